#!/bin/bash
# Stands in for IIS: serves ASP.NET site folders under virtual paths on 127.0.0.1/localhost,
# Debian's fastcgi-mono-server4 behind Debian's nginx.
#   serve.sh start PORT /VPATH/:FOLDER [/VPATH2/:FOLDER2 ...]   (IIS_EXTRA=file of nginx lines for the server block)
#   serve.sh stop PORT
set -e
here=$(cd "$(dirname "$0")" && pwd)
port=$2; state=/tmp/iis-$port; fport=$((port + 9000))
if [ "$1" = stop ]; then
  [ -f "$state/nginx.pid" ] && nginx -c "$state/nginx.conf" -s stop 2>/dev/null || true
  [ -f "$state/mono.pid" ] && kill "$(cat "$state/mono.pid")" 2>/dev/null || true
  rm -f "$state/nginx.pid" "$state/mono.pid"; exit 0
fi
[ "$1" = start ] && [ $# -ge 3 ] || { echo "usage: $0 start PORT /VPATH/:FOLDER ... | stop PORT" >&2; exit 2; }
shift 2; mkdir -p "$state"; apps=""; locs=""
for a in "$@"; do
  v=${a%%:*}; d=$(cd "${a#*:}" && pwd)
  apps="$apps${apps:+,}$v:$d/"
  locs="$locs  location $v { fastcgi_pass 127.0.0.1:$fport; include /etc/nginx/fastcgi_params;
    fastcgi_param PATH_INFO \"\"; fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name; }
"
done
extra=""; [ -n "$IIS_EXTRA" ] && extra="include $(readlink -f "$IIS_EXTRA");"
cat > "$state/nginx.conf" <<CONF
pid $state/nginx.pid; error_log $state/nginx-error.log; worker_processes 1;
events { worker_connections 64; }
http {
  include /etc/nginx/mime.types; charset utf-8; access_log $state/nginx-access.log; client_max_body_size 200m;
  client_body_temp_path $state/body; fastcgi_temp_path $state/fastcgi; proxy_temp_path $state/proxy;
  uwsgi_temp_path $state/uwsgi; scgi_temp_path $state/scgi;
  server { listen 127.0.0.1:$port; listen [::1]:$port;
  $extra
$locs  }
}
CONF
PATH="$here:$PATH" MONO_IOMAP=all setsid fastcgi-mono-server4 /applications="$apps" /socket=tcp:127.0.0.1:$fport \
  > "$state/mono.log" 2>&1 < /dev/null & echo $! > "$state/mono.pid"
nginx -c "$state/nginx.conf"
url=http://127.0.0.1:$port${1%%:*}
for i in $(seq 120); do
  code=$(curl -s -o /dev/null -w '%{http_code}' "$url" || true)
  [ "$code" != 000 ] && [ "$code" != 502 ] && break; sleep 1
done
echo "$url (HTTP $code), logs in $state"
