#!/usr/bin/env bash
# Starts a local PostgreSQL server for the bill print on this machine (on localhost, port
# FENNOREN_PGPORT or 54329, data in FENNOREN_PGDATA or /tmp/fennoren-pgdata), then creates the
# database fennoren anew and loads db/schema.sql, db/sample.sql and the SQL files given as
# arguments. As root it runs the server as the user postgres.
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
data=${FENNOREN_PGDATA:-/tmp/fennoren-pgdata}
port=${FENNOREN_PGPORT:-54329}
as_server() { if [ "$(id -u)" = 0 ]; then runuser -u postgres -- "$@"; else "$@"; fi; }

if [ ! -s "$data/PG_VERSION" ]; then
    mkdir -p "$data"
    if [ "$(id -u)" = 0 ]; then chown postgres "$data"; fi
    as_server initdb -D "$data" -U postgres --auth=trust >/dev/null
fi
as_server pg_ctl -D "$data" status >/dev/null ||
    as_server pg_ctl -D "$data" -w -l "$data/server.log" -o "-c listen_addresses=localhost -p $port -k $data" start >/dev/null

sql() { PGOPTIONS="-c client_min_messages=warning" psql -h localhost -p "$port" -U postgres -v ON_ERROR_STOP=1 -q "$@"; }
sql -d postgres -c "DROP DATABASE IF EXISTS fennoren" -c "CREATE DATABASE fennoren"
files=(-f "$here/schema.sql" -f "$here/sample.sql")
for f in "$@"; do files+=(-f "$f"); done
sql -d fennoren "${files[@]}"
