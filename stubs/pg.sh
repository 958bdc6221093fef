#!/usr/bin/env bash
# Stands in for the program's SQL Server: a PostgreSQL of this run's own on 127.0.0.1, with the
# database the program uses (role and database garmenex, schema 001_GarmeNex/db/schema.sql).
#   stubs/pg.sh start   initdb when new, start, create role+database and load the schema when new
#   stubs/pg.sh stop    stop it
#   stubs/pg.sh status  exit 0 when it runs
# Data lives in .run/pg (or /tmp/garmenex-pg-<hash> when the postgres user cannot reach the
# checkout). GARMENEX_PG_PORT (default 5439) and GARMENEX_PG_DATA override port and folder;
# GARMENEX_PG_DB (default garmenex) names the database and its role (the tests use their own).
# PostgreSQL refuses to run as root, so as root its programs run as the postgres user.
set -euo pipefail

REPO="$(cd "$(dirname "${BASH_SOURCE[0]}")/.." && pwd)"
BIN="$(ls -d /usr/lib/postgresql/*/bin | sort -V | tail -n 1)"
PORT="${GARMENEX_PG_PORT:-5439}"
DB="${GARMENEX_PG_DB:-garmenex}"

as_pg() {
    if [ "$(id -u)" = 0 ]; then runuser -u postgres -- "$@"; else "$@"; fi
}

DATA="${GARMENEX_PG_DATA:-$REPO/.run/pg}"
mkdir -p "$(dirname "$DATA")"
if ! as_pg test -x "$(dirname "$DATA")"; then
    DATA="/tmp/garmenex-pg-$(printf '%s' "$REPO" | md5sum | cut -c1-8)"
fi
PSQL=("$BIN/psql" -X -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -p "$PORT")

case "${1:-}" in
start)
    if [ ! -s "$DATA/PG_VERSION" ]; then
        mkdir -p "$DATA"
        [ "$(id -u)" = 0 ] && chown postgres:postgres "$DATA"
        chmod 700 "$DATA"
        as_pg "$BIN/initdb" -D "$DATA" -U postgres --auth=trust -E UTF8 --locale=C.UTF-8 >/dev/null
        printf "listen_addresses = '127.0.0.1'\nunix_socket_directories = ''\ndatestyle = 'iso, mdy'\n" \
            | as_pg tee -a "$DATA/postgresql.conf" >/dev/null
    fi
    if ! as_pg "$BIN/pg_ctl" -D "$DATA" status >/dev/null; then
        as_pg "$BIN/pg_ctl" -D "$DATA" -l "$DATA/server.log" -o "-p $PORT" -w start >/dev/null
    fi
    if [ "$("${PSQL[@]}" -U postgres -d postgres -tAc "SELECT 1 FROM pg_database WHERE datname = '$DB'")" != 1 ]; then
        "${PSQL[@]}" -U postgres -d postgres -c "DO \$\$ BEGIN IF NOT EXISTS (SELECT FROM pg_roles WHERE rolname = '$DB') THEN CREATE ROLE $DB LOGIN PASSWORD '$DB'; END IF; END \$\$"
        "${PSQL[@]}" -U postgres -d postgres -c "CREATE DATABASE $DB OWNER $DB"
        if ! "${PSQL[@]}" -U "$DB" -d "$DB" --single-transaction -f "$REPO/001_GarmeNex/db/schema.sql"; then
            "${PSQL[@]}" -U postgres -d postgres -c "DROP DATABASE $DB"
            exit 1
        fi
    fi
    echo "PostgreSQL on 127.0.0.1:$PORT, database $DB (data $DATA)"
    ;;
stop)
    if [ -s "$DATA/PG_VERSION" ] && as_pg "$BIN/pg_ctl" -D "$DATA" status >/dev/null; then
        as_pg "$BIN/pg_ctl" -D "$DATA" -m fast -w stop >/dev/null
    fi
    ;;
status)
    [ -s "$DATA/PG_VERSION" ] && as_pg "$BIN/pg_ctl" -D "$DATA" status >/dev/null
    ;;
*)
    echo "usage: $0 start|stop|status" >&2
    exit 2
    ;;
esac
