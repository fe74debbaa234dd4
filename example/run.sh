#!/usr/bin/env bash
# Starts the example: PostgreSQL and the SQL Server stand-in as the test command starts them, a few
# sample rows (example/sample.sql), then the example program under Mono. Needs root.
set -euo pipefail
cd "$(dirname "$0")/.."
source stubs/start.sh
start_database
psql -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -U swglobals swglobals -f example/sample.sql
dotnet build -v q -nologo example/Example.vbproj
mono example/bin/Debug/net48/Example.exe "127.0.0.1,$SQLSERVER_PORT"
