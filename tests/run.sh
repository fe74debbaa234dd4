#!/usr/bin/env bash
# Builds the library and runs its tests under Mono, in a virtual X display, against the SQL Server
# stand-in over PostgreSQL: starts PostgreSQL, makes a fresh database, starts the stand-in, loads
# the library's schema, runs the tests, then stops what it started.
set -euo pipefail
cd "$(dirname "$0")/.."
export MONO_IOMAP=all DOTNET_NOLOGO=1 DOTNET_CLI_TELEMETRY_OPTOUT=1
export SQLSERVER_PORT=${SQLSERVER_PORT:-14330}
export PGPASSWORD=swglobals

started_pg=
if ! pg_ctlcluster 15 main status >/dev/null 2>&1; then pg_ctlcluster 15 main start; started_pg=1; fi
su postgres -c "psql -qtAc \"select 1 from pg_roles where rolname = 'swglobals'\"" | grep -q 1 ||
  su postgres -c "psql -qc \"create role swglobals login password 'swglobals'\""
su postgres -c "dropdb --if-exists swglobals && createdb -O swglobals swglobals"

dotnet build -v q -nologo stubs/SqlServer/SqlServer.vbproj
mono stubs/SqlServer/bin/Debug/net48/SqlServer.exe "$SQLSERVER_PORT" > /tmp/sqlserver-standin.log 2>&1 &
standin=$!
cleanup() { kill "$standin" 2>/dev/null || true; if [ -n "$started_pg" ]; then pg_ctlcluster 15 main stop; fi; }
trap cleanup EXIT
for _ in $(seq 1 50); do grep -q listening /tmp/sqlserver-standin.log && break; sleep 0.2; done
psql -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -U swglobals swglobals -f db/schema.sql

xvfb-run -a dotnet test tests/swglobals.Tests.vbproj "$@"
