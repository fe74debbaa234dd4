#!/usr/bin/env bash
# Builds the library and runs its tests under Mono, in a virtual X display, against the stand-ins:
# starts PostgreSQL, makes a fresh database, starts the SQL Server stand-in and loads the library's
# schema; points the exercise portal's and the time server's host names at this machine and starts
# their stand-ins (the portal's self-signed certificate made trusted); runs the tests, then stops
# what it started. Needs root (PostgreSQL, /etc/hosts, the certificate store, port 123 and 443).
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

for host in v4.api.physiotec.ca time-b.nist.gov; do
  grep -q " $host\$" /etc/hosts || echo "127.0.0.1 $host" >> /etc/hosts
done
cert=/usr/local/share/ca-certificates/swglobals-portal-standin.crt
if [ ! -f /tmp/swglobals-portal.pfx ] || [ ! -f "$cert" ]; then
  openssl req -x509 -newkey rsa:2048 -nodes -days 30 -subj /CN=v4.api.physiotec.ca \
    -addext subjectAltName=DNS:v4.api.physiotec.ca -keyout /tmp/swglobals-portal.key -out "$cert" 2>/dev/null
  openssl pkcs12 -export -keypbe PBE-SHA1-3DES -certpbe PBE-SHA1-3DES -macalg sha1 -passout pass: -inkey /tmp/swglobals-portal.key -in "$cert" -out /tmp/swglobals-portal.pfx
  update-ca-certificates >/dev/null
  cert-sync /etc/ssl/certs/ca-certificates.crt >/dev/null
fi

for stub in SqlServer Ntp ExercisePortal; do dotnet build -v q -nologo "stubs/$stub/$stub.vbproj"; done
pids=()
cleanup() { kill "${pids[@]}" 2>/dev/null || true; if [ -n "$started_pg" ]; then pg_ctlcluster 15 main stop; fi; }
trap cleanup EXIT
start() { log=/tmp/swglobals-$1.log; shift; mono "$@" > "$log" 2>&1 & pids+=($!);
  for _ in $(seq 1 50); do grep -q listening "$log" && return; sleep 0.2; done; cat "$log"; exit 1; }
start sqlserver stubs/SqlServer/bin/Debug/net48/SqlServer.exe "$SQLSERVER_PORT"
export NTP_OFFSET_FILE=/tmp/swglobals-ntp-offset
rm -f "$NTP_OFFSET_FILE"
start ntp stubs/Ntp/bin/Debug/net48/Ntp.exe 123 "$NTP_OFFSET_FILE"
start portal stubs/ExercisePortal/bin/Debug/net48/ExercisePortal.exe /tmp/swglobals-portal.pfx 443
psql -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -U swglobals swglobals -f db/schema.sql

xvfb-run -a dotnet test tests/swglobals.Tests.vbproj "$@"
