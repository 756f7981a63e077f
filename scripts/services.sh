#!/usr/bin/env bash
# Starts or stops the services the tests and the example use:
#   PostgreSQL (a throwaway cluster under .run/, on 127.0.0.1:5433, database posbackoffice, loaded afresh on
#   each start), the SQL Server stand-in (stubs/SqlServer) in front of it, and the data service stand-in.
# Usage: bash scripts/services.sh start|stop
set -euo pipefail
cd "$(dirname "$0")/.."
ROOT=$(pwd)
RUN=$ROOT/.run
PGPORT=5433
DB=posbackoffice
STANDIN=stubs/SqlServer/bin/Debug/net48/SqlServer.exe

as_pg() { # runs a PostgreSQL tool as the postgres user when we are root (initdb refuses root)
  if [ "$(id -u)" = 0 ]; then runuser -u postgres -- "$@"; else "$@"; fi
}

wait_port() { # port, name
  for _ in $(seq 150); do
    (exec 3<>"/dev/tcp/127.0.0.1/$1") 2>/dev/null && return 0
    sleep 0.2
  done
  echo "$2 did not answer on port $1" >&2
  return 1
}

stop_pid() { # pid file
  if [ -f "$1" ]; then
    kill "$(cat "$1")" 2>/dev/null || true
    rm -f "$1"
  fi
}

start() {
  stop >/dev/null 2>&1 || true
  command -v mono >/dev/null || { apt-get update -q; DEBIAN_FRONTEND=noninteractive apt-get install -y -q mono-complete; }
  ls /usr/lib/postgresql/*/bin/initdb >/dev/null 2>&1 || { apt-get update -q; DEBIAN_FRONTEND=noninteractive apt-get install -y -q postgresql; }
  local pgbin
  pgbin=$(ls -d /usr/lib/postgresql/*/bin | sort -V | tail -1)

  # PostgreSQL
  mkdir -p "$RUN"
  [ "$(id -u)" = 0 ] && chown postgres "$RUN"
  if [ ! -f "$RUN/pg/PG_VERSION" ]; then
    as_pg "$pgbin/initdb" -D "$RUN/pg" -U postgres --auth=trust -E UTF8 --locale=C >"$RUN/initdb.log"
  fi
  as_pg "$pgbin/pg_ctl" -D "$RUN/pg" -l "$RUN/pg.log" -o "-h 127.0.0.1 -p $PGPORT -k $RUN" -w start >/dev/null
  local psql=(psql -h 127.0.0.1 -p "$PGPORT" -U postgres -v ON_ERROR_STOP=1 -q)
  "${psql[@]}" -c "DROP DATABASE IF EXISTS $DB" -c "CREATE DATABASE $DB"

  # SQL Server stand-in
  dotnet build stubs/SqlServer/SqlServer.vbproj -nologo -v q -clp:NoSummary
  local port
  port=$(sed -n 's/.*key="Port" value="\([0-9]*\)".*/\1/p' "$STANDIN.config")
  nohup mono "$STANDIN" >"$RUN/sqlserver.log" 2>&1 &
  echo $! >"$RUN/sqlserver.pid"
  wait_port "$port" "SQL Server stand-in"
  if ls 002_clsPrint/src/Database/*.sql >/dev/null 2>&1; then
    mono "$STANDIN" --load 002_clsPrint/src/Database/*.sql
  fi

  # data service stand-in (stubs/DataService): started here
  dotnet build stubs/DataService/DataService.vbproj -nologo -v q -clp:NoSummary
  local service=stubs/DataService/bin/Debug/net48/DataService.exe
  nohup mono "$service" >"$RUN/dataservice.log" 2>&1 &
  echo $! >"$RUN/dataservice.pid"
  wait_port "$(sed -n 's/.*key="Address" value="http:\/\/[^:]*:\([0-9]*\).*/\1/p' "$service.config")" "data service stand-in"
}

stop() {
  # data service stand-in (stubs/DataService): stopped here
  stop_pid "$RUN/dataservice.pid"
  stop_pid "$RUN/sqlserver.pid"
  if [ -f "$RUN/pg/postmaster.pid" ]; then
    local pgbin
    pgbin=$(ls -d /usr/lib/postgresql/*/bin | sort -V | tail -1)
    as_pg "$pgbin/pg_ctl" -D "$RUN/pg" -m fast -w stop >/dev/null || true
  fi
}

case "${1:-}" in
  start) start ;;
  stop) stop ;;
  *) echo "usage: bash scripts/services.sh start|stop" >&2; exit 2 ;;
esac
