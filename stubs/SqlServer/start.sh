#!/usr/bin/env bash
# Stand-in for Microsoft SQL Server (start): runs a private PostgreSQL (unix socket only) and the
# TDS stand-in in front of it on 127.0.0.1:$ASSETVIEW_SQL_PORT (default 14330). A new database gets
# 003_AssetView/src/schema.sql. State and logs: $ASSETVIEW_SQL_DIR (default /tmp/assetview-sql).
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
state=${ASSETVIEW_SQL_DIR:-/tmp/assetview-sql}
port=${ASSETVIEW_SQL_PORT:-14330}
pgbin=$(ls -d /usr/lib/postgresql/*/bin | sort -V | tail -n 1)
pg="Host=$state;Username=postgres;Database=assetview;Pooling=false"
mkdir -p "$state"
[ "$(id -u)" = 0 ] && chown postgres "$state"
as_pg() { if [ "$(id -u)" = 0 ]; then runuser -u postgres -- "$@"; else "$@"; fi; }

if [ ! -f "$state/data/PG_VERSION" ]; then
  as_pg "$pgbin/initdb" -D "$state/data" -U postgres --auth=trust -E UTF8 --locale=C >"$state/initdb.log"
fi
if ! as_pg "$pgbin/pg_ctl" -D "$state/data" status >/dev/null 2>&1; then
  as_pg "$pgbin/pg_ctl" -D "$state/data" -l "$state/postgres.log" -w \
    -o "-c listen_addresses='' -c max_connections=300 -k $state" start >/dev/null
fi
psql=("$pgbin/psql" -h "$state" -U postgres -tAq)
if [ -z "$("${psql[@]}" -d postgres -c "select 1 from pg_database where datname = 'assetview'")" ]; then
  "${psql[@]}" -d postgres -c "create database assetview"
fi
schema=()
if [ -z "$("${psql[@]}" -d assetview -c "select to_regclass('seriesgraficos')")" ]; then
  schema=(--schema "$here/../../003_AssetView/src/schema.sql")
fi

if [ -f "$state/sqlserver.pid" ] && kill -0 "$(cat "$state/sqlserver.pid")" 2>/dev/null; then
  echo "SQL Server stand-in already running (pid $(cat "$state/sqlserver.pid"))"
  exit 0
fi
dotnet build "$here/SqlServer.vbproj" -c Release -nologo -v q >"$state/build.log" 2>&1 || { cat "$state/build.log"; exit 1; }
nohup dotnet "$here/bin/Release/net10.0/SqlServer.dll" --port "$port" --pg "$pg" "${schema[@]}" \
  >"$state/sqlserver.log" 2>&1 &
echo $! >"$state/sqlserver.pid"
for _ in $(seq 1 120); do
  if (exec 3<>"/dev/tcp/127.0.0.1/$port") 2>/dev/null; then
    echo "SQL Server stand-in on 127.0.0.1:$port; logs: $state/sqlserver.log, $state/postgres.log"
    exit 0
  fi
  kill -0 "$(cat "$state/sqlserver.pid")" 2>/dev/null || break
  sleep 0.5
done
echo "SQL Server stand-in did not start; log $state/sqlserver.log:" >&2
cat "$state/sqlserver.log" >&2
exit 1
