#!/bin/bash
# Starts the program: PostgreSQL and the SQL Server stand-in (stubs/sqlserver/db.sh, which creates
# the databases from database/ when they are new), then fastcgi-mono-server4 behind lighttpd on
# 127.0.0.1, serving the site root 048_ASP/src, and prints the address.
# "scripts/start.sh stop" stops them. Runtime files (pids, socket, config, logs) go to .run/.
# The port is 8090 unless PORT says otherwise.
set -u
cd "$(dirname "$0")/.."
ROOT=$(pwd)
RUN=$ROOT/.run
SITE=$ROOT/048_ASP/src
PORT=${PORT:-8090}
export MONO_IOMAP=all

stop() {
  [ -f "$RUN/lighttpd.pid" ] && kill "$(cat "$RUN/lighttpd.pid")" 2>/dev/null
  [ -f "$RUN/mono.pid" ] && kill "$(cat "$RUN/mono.pid")" 2>/dev/null
  [ -f "$RUN/simo.pid" ] && kill "$(cat "$RUN/simo.pid")" 2>/dev/null
  [ -f "$RUN/transfer.pid" ] && kill "$(cat "$RUN/transfer.pid")" 2>/dev/null
  rm -f "$RUN/lighttpd.pid" "$RUN/mono.pid" "$RUN/mono.sock" "$RUN/simo.pid" "$RUN/transfer.pid"
  bash stubs/sqlserver/db.sh stop
}

if [ "${1:-}" = stop ]; then
  stop
  exit 0
fi

# .run/backup is the folder of the database backups (Backup.aspx, master config db_backup_location).
mkdir -p "$RUN/backup"
# The reports write their Word files here (and delete those older than ten minutes).
mkdir -p "$SITE/Templates/Reports"
[ -f "$SITE/bin/App.dll" ] || dotnet build Courts.slnx -nologo -v q || exit 1
bash stubs/sqlserver/db.sh start || exit 1

# The database-object hashes Application_Start reads, made again when database/ changed.
if [ ! -f "$SITE/dbobjects.dat" ] || [ -n "$(find database -name '*.sql' -newer "$SITE/dbobjects.dat")" ]; then
  mcs -nologo -r:"$SITE/bin/ECRISCourtBusinessLogic.dll" -r:System.Data -r:System.Xml -out:"$RUN/dbobjects.exe" scripts/dbobjects.cs \
    && MONO_PATH="$SITE/bin" mono "$RUN/dbobjects.exe" database "$SITE" || { stop; exit 1; }
fi

# The insolvency bulletin and trade register stand-in, on the port the URLs in Web.config name;
# it delivers the proofs of publication to the site's SIMOWebService.asmx.
SIMO=stubs/simo/bin/Debug/net10.0/Simo.dll
[ -f "$SIMO" ] || dotnet build stubs/simo/Simo.csproj -nologo -v q || { stop; exit 1; }
SIMO_PORT=$(grep -o '127.0.0.1:[0-9]*/SIMO.CererePublicare' "$SITE/Web.config" | cut -d: -f2 | cut -d/ -f1)
setsid dotnet "$SIMO" "$SIMO_PORT" "http://127.0.0.1:$PORT/SIMOWebService.asmx" > "$RUN/simo.log" 2>&1 < /dev/null &
echo $! > "$RUN/simo.pid"

sed -e "s#@SITE@#$SITE#g" -e "s#@RUN@#$RUN#g" -e "s#@PORT@#$PORT#g" scripts/lighttpd.conf.in > "$RUN/lighttpd.conf"
rm -f "$RUN/mono.sock"
setsid fastcgi-mono-server4 /applications=/:"$SITE" /socket=unix:"$RUN/mono.sock" > "$RUN/mono.log" 2>&1 < /dev/null &
echo $! > "$RUN/mono.pid"
for i in $(seq 30); do [ -S "$RUN/mono.sock" ] && break; sleep 1; done
lighttpd -f "$RUN/lighttpd.conf" || { stop; exit 1; }

# The transfer service of the institutions' network (stubs/transferservice): the request router,
# the delivery of the queued packages and the partner institutions, on the ports Web.config names;
# the courts of this installation are the site's.
TRANSFER=stubs/transferservice/bin/Debug/net48/TransferService.exe
[ -f "$TRANSFER" ] || dotnet build stubs/transferservice/TransferService.csproj -nologo -v q || { stop; exit 1; }
setsid mono "$TRANSFER" "$SITE" "http://127.0.0.1:$PORT/" > "$RUN/transfer.log" 2>&1 < /dev/null &
echo $! > "$RUN/transfer.pid"

# The first request starts the application (Application_Start) and compiles the pages.
python3 -c "import urllib.request as u; u.urlopen('http://127.0.0.1:$PORT/index.aspx', timeout=300)" 2>/dev/null
echo "http://127.0.0.1:$PORT/"
