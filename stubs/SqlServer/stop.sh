#!/usr/bin/env bash
# Stand-in for Microsoft SQL Server (stop): stops the TDS stand-in and its PostgreSQL started by
# start.sh. The data stays in $ASSETVIEW_SQL_DIR (default /tmp/assetview-sql); delete it for a new database.
set -u
state=${ASSETVIEW_SQL_DIR:-/tmp/assetview-sql}
pgbin=$(ls -d /usr/lib/postgresql/*/bin | sort -V | tail -n 1)
if [ -f "$state/sqlserver.pid" ]; then
  kill "$(cat "$state/sqlserver.pid")" 2>/dev/null
  rm -f "$state/sqlserver.pid"
fi
if [ -f "$state/data/PG_VERSION" ]; then
  if [ "$(id -u)" = 0 ]; then
    runuser -u postgres -- "$pgbin/pg_ctl" -D "$state/data" -m fast -w stop >/dev/null 2>&1
  else
    "$pgbin/pg_ctl" -D "$state/data" -m fast -w stop >/dev/null 2>&1
  fi
fi
echo "SQL Server stand-in and its PostgreSQL stopped"
