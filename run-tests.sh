#!/usr/bin/env bash
# Builds everything, starts what the tests talk to (the SQL Server stand-in over PostgreSQL,
# DLUpload on port 8081, AssetView with the ASP session stand-in on port 80), runs every test and
# stops the servers again.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build AssetView.slnx
stop() {
  stubs/IIS/serve.sh stop 8081 || true
  stubs/IIS/serve.sh stop 80 || true
  stubs/SqlServer/stop.sh || true
}
trap stop EXIT
stubs/SqlServer/start.sh
stubs/IIS/serve.sh start 8081 /DLUpload/:001_DLUpload/src
IIS_EXTRA=stubs/AspSession/nginx.conf stubs/IIS/serve.sh start 80 /AssetView/:003_AssetView/src /AspSession/:stubs/AspSession
dotnet test AssetView.slnx --no-build
