#!/bin/bash
# Starts/stops the SQL Server stand-in: Debian's PostgreSQL 15 in <root>/.run/pgdata and the TDS
# listener of this folder (port from sqlserver.json), and loads <root>/database/*.sql when new.
#   db.sh start | stop | load FILE... | reload (drops the databases and loads database/*.sql again)
set -e
HERE="$(cd "$(dirname "$0")" && pwd)"
ROOT="$(cd "$HERE/../.." && pwd)"
RUN="$ROOT/.run"
PGDATA="$RUN/pgdata"
PGBIN="${PGBIN:-/usr/lib/postgresql/15/bin}"
PGPORT=$(grep -o 'Port=[0-9]*' "$HERE/sqlserver.json" | head -1 | cut -d= -f2)
PORT=$(grep -o '"port": *[0-9]*' "$HERE/sqlserver.json" | grep -o '[0-9]*$')
OUT="$RUN/sqlserver"
MAIN=ecris_cdms_2007   # each script file starts in the courts database (ConnectionString)
asuser() { if [ "$(id -u)" = 0 ]; then su postgres -s /bin/bash -c "cd / && $*"; else bash -c "$*"; fi; }

pg_start() {
  mkdir -p "$RUN"
  if [ ! -f "$PGDATA/PG_VERSION" ]; then
    if [ "$(id -u)" = 0 ] && ! su postgres -s /bin/bash -c "test -x '$RUN'"; then
      # the postgres user cannot reach this folder: keep the data in a temporary folder, linked from .run
      rm -rf "$PGDATA"; ln -s "$(mktemp -d "${TMPDIR:-/tmp}/sqlserver-pgdata.XXXXXX")" "$PGDATA"
    fi
    mkdir -p "$PGDATA"; [ "$(id -u)" = 0 ] && chown postgres:postgres "$PGDATA/"
    asuser "'$PGBIN/initdb' -D '$(readlink -f "$PGDATA")' -U postgres -A trust -E UTF8 --locale=C.UTF-8" >"$RUN/initdb.log"
    NEW=1
  fi
  local D; D=$(readlink -f "$PGDATA")
  if ! asuser "'$PGBIN/pg_ctl' -D '$D' status" >/dev/null 2>&1; then
    asuser "'$PGBIN/pg_ctl' -D '$D' -w -l '$D/server.log' -o \"-p $PGPORT -c listen_addresses=127.0.0.1 -c unix_socket_directories='' -c max_connections=300 -c fsync=off\" start" >/dev/null
  fi
}
build() { dotnet build "$HERE/SqlServer.csproj" -c Release -o "$OUT" -nologo -v q >"$RUN/sqlserver-build.log" 2>&1 || { cat "$RUN/sqlserver-build.log"; exit 1; }; }
load() { (cd "$HERE" && dotnet "$OUT/SqlServer.dll" load -d "$MAIN" "$@"); }
up() { (exec 3<>"/dev/tcp/127.0.0.1/$PORT") 2>/dev/null; }

case "$1" in
  start)
    NEW=; pg_start; build
    if [ -n "$NEW" ] || ! load --exists; then load "$ROOT"/database/*.sql; fi
    if ! up; then
      (cd "$HERE" && exec dotnet "$OUT/SqlServer.dll" serve </dev/null >"$RUN/sqlserver.log" 2>&1) &
      echo $! >"$RUN/sqlserver.pid"
      for i in $(seq 1 100); do up && break; sleep 0.2; done
      up || { cat "$RUN/sqlserver.log"; exit 1; }
    fi
    echo "sqlserver stand-in on 127.0.0.1,$PORT" ;;
  stop)
    if [ -f "$RUN/sqlserver.pid" ]; then
      P=$(cat "$RUN/sqlserver.pid"); kill "$P" 2>/dev/null || true
      for i in $(seq 1 50); do kill -0 "$P" 2>/dev/null || break; sleep 0.1; done
      rm -f "$RUN/sqlserver.pid"
    fi
    if [ -f "$PGDATA/PG_VERSION" ]; then asuser "'$PGBIN/pg_ctl' -D '$(readlink -f "$PGDATA")' -m fast stop" >/dev/null 2>&1 || true; fi ;;
  load) shift; pg_start; [ -f "$OUT/SqlServer.dll" ] || build; load "$@" ;;
  reload) pg_start; build; load --drop "$ROOT"/database/*.sql ;;
  *) echo "usage: $0 start|stop|load FILE...|reload"; exit 2 ;;
esac
