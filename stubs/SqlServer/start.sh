#!/bin/bash
# Starts PostgreSQL and the stand-in for Microsoft SQL Server (stubs/SqlServer) on 127.0.0.1:${SQLSTUB_PORT:-14330}.
#   --fresh   drop and recreate the databases mivolix and ixsator_intercambio, then load
#             database/mivolix.sql and database/intercambio.sql through the stand-in
#   --sample  also load stubs/SqlServer/sample.sql into MIVOLIX
# Run as root. Log: /tmp/sqlserver-stub.log, pid: /tmp/sqlserver-stub.pid
set -e
HERE="$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)"
ROOT="$(cd "$HERE/../.." && pwd)"
PORT="${SQLSTUB_PORT:-14330}"
LOG=/tmp/sqlserver-stub.log
PIDFILE=/tmp/sqlserver-stub.pid
FRESH=0; SAMPLE=0
for a in "$@"; do
  case "$a" in
    --fresh) FRESH=1 ;;
    --sample) SAMPLE=1 ;;
    *) echo "unknown option $a" >&2; exit 2 ;;
  esac
done

# PostgreSQL (Debian's cluster)
if ! command -v pg_ctlcluster >/dev/null; then
  DEBIAN_FRONTEND=noninteractive apt-get install -y postgresql >/dev/null
fi
VER="$(ls /usr/lib/postgresql | sort -n | tail -1)"
if ! pg_lsclusters -h | grep -q "^$VER main .* online"; then
  pg_ctlcluster "$VER" main start || service postgresql start
fi
for i in $(seq 1 30); do su postgres -c "psql -qAtc 'select 1'" >/dev/null 2>&1 && break; sleep 1; done
psql_pg() { su postgres -c "psql -v ON_ERROR_STOP=1 -qAt -c \"$1\""; }
[ "$(psql_pg "select 1 from pg_roles where rolname='elrivo'")" = 1 ] || psql_pg "CREATE ROLE elrivo LOGIN SUPERUSER PASSWORD 'elrivo'"
up() { (exec 3<>/dev/tcp/127.0.0.1/$PORT) 2>/dev/null; }
stop_stub() {
  if [ -f "$PIDFILE" ] && kill -0 "$(cat "$PIDFILE")" 2>/dev/null; then
    kill "$(cat "$PIDFILE")"; for i in $(seq 1 20); do up || break; sleep 0.2; done
  fi
}
if [ $FRESH = 1 ]; then
  stop_stub
  for db in mivolix ixsator_intercambio; do psql_pg "DROP DATABASE IF EXISTS $db WITH (FORCE)"; done
fi
for db in mivolix ixsator_intercambio; do
  [ "$(psql_pg "select 1 from pg_database where datname='$db'")" = 1 ] || psql_pg "CREATE DATABASE $db OWNER elrivo ENCODING 'UTF8' TEMPLATE template0"
done

# the stand-in
DLL="$HERE/bin/Release/SqlServer.dll"
if ! up; then
  dotnet build "$HERE/SqlServer.vbproj" -c Release -nologo -v q >/tmp/sqlserver-stub-build.log 2>&1 || { cat /tmp/sqlserver-stub-build.log; exit 1; }
  nohup dotnet "$DLL" --port "$PORT" >"$LOG" 2>&1 &
  echo $! >"$PIDFILE"
  for i in $(seq 1 60); do up && break; sleep 0.5; done
  up || { echo "stand-in did not start; see $LOG" >&2; exit 1; }
fi
load() { dotnet "$DLL" load "$1" "$2" --server "127.0.0.1,$PORT"; }
if [ $FRESH = 1 ]; then
  [ -f "$ROOT/database/mivolix.sql" ] && load MIVOLIX "$ROOT/database/mivolix.sql"
  [ -f "$ROOT/database/intercambio.sql" ] && load IXSATOR_INTERCAMBIO "$ROOT/database/intercambio.sql"
fi
if [ $SAMPLE = 1 ] && [ -f "$HERE/sample.sql" ]; then
  load MIVOLIX "$HERE/sample.sql"
fi
echo "SQL Server stand-in on 127.0.0.1,$PORT (PostgreSQL $VER)"
