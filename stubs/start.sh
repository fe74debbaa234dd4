#!/usr/bin/env bash
# Sourced by the test command and the example: starts the stand-ins the library talks to, on this
# machine, and stops them (and PostgreSQL, if it started it) when the caller exits. Needs root.
#   start_database: PostgreSQL, a fresh swglobals database, the SQL Server stand-in on
#                   $SQLSERVER_PORT (default 14330) and the library's schema (db/schema.sql).
#   start_network:  the exercise-portal and NTP stand-ins, their host names pointed at 127.0.0.1
#                   and the portal's self-signed certificate made trusted.
export MONO_IOMAP=all DOTNET_NOLOGO=1 DOTNET_CLI_TELEMETRY_OPTOUT=1
export SQLSERVER_PORT=${SQLSERVER_PORT:-14330}
export PGPASSWORD=swglobals
started_pg=
pids=()
cleanup() { kill "${pids[@]}" 2>/dev/null || true; if [ -n "$started_pg" ]; then pg_ctlcluster 15 main stop; fi; }
trap cleanup EXIT

start() { log=/tmp/swglobals-$1.log; shift; mono "$@" > "$log" 2>&1 & pids+=($!);
  for _ in $(seq 1 50); do grep -q listening "$log" && return; sleep 0.2; done; cat "$log"; exit 1; }

start_database() {
  if ! pg_ctlcluster 15 main status >/dev/null 2>&1; then pg_ctlcluster 15 main start; started_pg=1; fi
  su postgres -c "psql -qtAc \"select 1 from pg_roles where rolname = 'swglobals'\"" | grep -q 1 ||
    su postgres -c "psql -qc \"create role swglobals login password 'swglobals'\""
  su postgres -c "dropdb --if-exists swglobals && createdb -O swglobals swglobals"
  dotnet build -v q -nologo stubs/SqlServer/SqlServer.vbproj
  start sqlserver stubs/SqlServer/bin/Debug/net48/SqlServer.exe "$SQLSERVER_PORT"
  psql -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -U swglobals swglobals -f db/schema.sql
}

start_network() {
  for host in v4.api.physiotec.ca time-b.nist.gov; do
    grep -q " $host\$" /etc/hosts || echo "127.0.0.1 $host" >> /etc/hosts
  done
  cert=/usr/local/share/ca-certificates/swglobals-portal-standin.crt
  if [ ! -f /tmp/swglobals-portal.pfx ] || [ ! -f "$cert" ]; then
    openssl req -x509 -newkey rsa:2048 -nodes -days 30 -subj /CN=v4.api.physiotec.ca \
      -addext subjectAltName=DNS:v4.api.physiotec.ca -keyout /tmp/swglobals-portal.key -out "$cert" 2>/dev/null
    openssl pkcs12 -export -keypbe PBE-SHA1-3DES -certpbe PBE-SHA1-3DES -macalg sha1 -passout pass: \
      -inkey /tmp/swglobals-portal.key -in "$cert" -out /tmp/swglobals-portal.pfx
    update-ca-certificates >/dev/null
    cert-sync /etc/ssl/certs/ca-certificates.crt >/dev/null
  fi
  for stub in Ntp ExercisePortal; do dotnet build -v q -nologo "stubs/$stub/$stub.vbproj"; done
  export NTP_OFFSET_FILE=/tmp/swglobals-ntp-offset
  rm -f "$NTP_OFFSET_FILE"
  start ntp stubs/Ntp/bin/Debug/net48/Ntp.exe 123 "$NTP_OFFSET_FILE"
  start portal stubs/ExercisePortal/bin/Debug/net48/ExercisePortal.exe /tmp/swglobals-portal.pfx 443
}
