#!/usr/bin/env bash
# Stand-in for Microsoft SQL Server: starts PostgreSQL (Debian's postgresql package), creates
# the login role and the databases afresh from SqlServer/schema.sql, builds the TDS listener
# if needed and starts it in the background on 127.0.0.1:PORT.
# Usage: bash stubs/start.sh [PORT]    (default 14330; run as root)
set -euo pipefail

PORT=${1:-14330}
HERE=$(cd "$(dirname "$0")" && pwd)
DIR=$HERE/SqlServer
OUT=$DIR/bin/Release/net10.0
DLL=$OUT/SqlServer.dll
LOG=$DIR/bin/listener.$PORT.log
PIDFILE=$DIR/bin/listener.$PORT.pid
PGVER=$(ls /usr/lib/postgresql | sort -n | tail -1)

# --- PostgreSQL ---------------------------------------------------------------
if ! pg_isready -q -h 127.0.0.1 -p 5432; then
    if [ -z "$(pg_lsclusters -h | awk -v v="$PGVER" '$1 == v && $2 == "main"')" ]; then
        pg_createcluster "$PGVER" main >/dev/null
    fi
    pg_ctlcluster "$PGVER" main start
fi
for _ in $(seq 1 60); do
    pg_isready -q -h 127.0.0.1 -p 5432 && break
    sleep 0.5
done
pg_isready -q -h 127.0.0.1 -p 5432 || { echo "PostgreSQL did not start" >&2; exit 1; }

# --- stop the old listener (it holds connections to the databases) -------------
if [ -f "$PIDFILE" ]; then
    OLD=$(cat "$PIDFILE")
    if grep -q "SqlServer.dll" "/proc/$OLD/cmdline" 2>/dev/null; then
        kill "$OLD" && while kill -0 "$OLD" 2>/dev/null; do sleep 0.1; done
    fi
    rm -f "$PIDFILE"
fi

# --- role and databases -------------------------------------------------------
runuser -u postgres -- psql -q -v ON_ERROR_STOP=1 -d postgres <<'SQL'
SET client_min_messages = warning;
DO $$ BEGIN
    IF NOT EXISTS (SELECT FROM pg_roles WHERE rolname = 'optima') THEN
        CREATE ROLE optima LOGIN PASSWORD 'optima';
    ELSE
        ALTER ROLE optima LOGIN PASSWORD 'optima';
    END IF;
END $$;
DROP DATABASE IF EXISTS cdn_knf_konfiguracja WITH (FORCE);
DROP DATABASE IF EXISTS cdn_firma_demo WITH (FORCE);
DROP DATABASE IF EXISTS cdn_firma_druga WITH (FORCE);
CREATE DATABASE cdn_knf_konfiguracja OWNER optima TEMPLATE template0 ENCODING 'UTF8' LOCALE 'C.UTF-8';
CREATE DATABASE cdn_firma_demo OWNER optima TEMPLATE template0 ENCODING 'UTF8' LOCALE 'C.UTF-8';
CREATE DATABASE cdn_firma_druga OWNER optima TEMPLATE template0 ENCODING 'UTF8' LOCALE 'C.UTF-8';
ALTER DATABASE cdn_knf_konfiguracja SET DateStyle = 'ISO, DMY';
ALTER DATABASE cdn_firma_demo SET DateStyle = 'ISO, DMY';
ALTER DATABASE cdn_firma_druga SET DateStyle = 'ISO, DMY';
SQL

load() {  # database konfig demo
    PGPASSWORD=optima psql -q -X -v ON_ERROR_STOP=1 -v konfig="$2" -v demo="$3" \
        -h 127.0.0.1 -p 5432 -U optima -d "$1" -f "$DIR/schema.sql"
}
load cdn_knf_konfiguracja true false
load cdn_firma_demo false true
load cdn_firma_druga false false

# --- build the listener if a source is newer than the build -------------------
if [ ! -f "$DLL" ] || [ -n "$(find "$DIR" -maxdepth 1 \( -name '*.vb' -o -name '*.vbproj' \) -newer "$DLL")" ]; then
    dotnet build "$DIR/SqlServer.vbproj" -c Release -nologo -v q
fi

# --- start it and wait until the port answers ---------------------------------
nohup dotnet "$DLL" "$PORT" >"$LOG" 2>&1 &
echo $! >"$PIDFILE"
for _ in $(seq 1 100); do
    if (exec 3<>"/dev/tcp/127.0.0.1/$PORT") 2>/dev/null; then
        echo "SQL Server stand-in on 127.0.0.1:$PORT (pid $(cat "$PIDFILE"), log $LOG)"
        exit 0
    fi
    kill -0 "$(cat "$PIDFILE")" 2>/dev/null || break
    sleep 0.2
done
echo "the SQL Server stand-in did not start; see $LOG" >&2
exit 1
