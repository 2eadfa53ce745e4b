#!/bin/sh
# Starts a private PostgreSQL server (Debian's package) on 127.0.0.1, port 55432, creates the
# database crtpes80 and loads src/schema.sql into it afresh. CRTPES80_DB, read by the tests and
# the example, defaults to this server.
set -e
cd "$(dirname "$0")"
BIN=$(ls -d /usr/lib/postgresql/*/bin | sort -V | tail -n 1)
DATA=/tmp/crtpes80-pg
run() { if [ "$(id -u)" = 0 ]; then runuser -u postgres -- "$@"; else "$@"; fi; }
if [ ! -f "$DATA/PG_VERSION" ]; then
    mkdir -p "$DATA"
    [ "$(id -u)" = 0 ] && chown postgres "$DATA"
    run "$BIN/initdb" -D "$DATA" -U postgres -A trust -E UTF8 --locale=C >/dev/null
fi
run "$BIN/pg_ctl" -D "$DATA" status >/dev/null ||
    run "$BIN/pg_ctl" -D "$DATA" -w -l "$DATA/log" -o "-h 127.0.0.1 -p 55432 -k /tmp" start
export PGHOST=127.0.0.1 PGPORT=55432 PGUSER=postgres PGCLIENTENCODING=UTF8 PGOPTIONS="-c client_min_messages=warning"
psql -Atc "SELECT 1 FROM pg_database WHERE datname = 'crtpes80'" | grep -q 1 ||
    createdb crtpes80
psql -q -d crtpes80 -v ON_ERROR_STOP=1 -f src/schema.sql
