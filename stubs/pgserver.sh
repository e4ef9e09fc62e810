#!/usr/bin/env bash
# Stand-in for the Oracle server: starts a throwaway PostgreSQL 15 cluster on localhost, creates
# the database and loads stubs/oracle.sql and src/schema.sql. Run again, it leaves a running
# server as it is. Settings: EOSCD_PGPORT (55432), EOSCD_PGDATA (/tmp/eoscd-pgdata).
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
port=${EOSCD_PGPORT:-55432}
data=${EOSCD_PGDATA:-/tmp/eoscd-pgdata}
bin=/usr/lib/postgresql/15/bin
as_owner() { if [ "$(id -u)" = 0 ]; then runuser -u postgres -- "$@"; else "$@"; fi; }
psql_eoscd() { psql -h localhost -p "$port" -U postgres -v ON_ERROR_STOP=1 -q "$@"; }

if [ ! -f "$data/PG_VERSION" ]; then
    mkdir -p "$data"
    [ "$(id -u)" = 0 ] && chown postgres "$data"
    as_owner "$bin/initdb" -D "$data" -U postgres -A trust -E UTF8 --locale=C >/dev/null
fi
if ! as_owner "$bin/pg_ctl" -D "$data" status >/dev/null 2>&1; then
    as_owner "$bin/pg_ctl" -D "$data" -w -l "$data/server.log" \
        -o "-p $port -k /tmp -c listen_addresses=localhost" start >/dev/null
fi
if [ -z "$(psql_eoscd -d postgres -tAc "SELECT 1 FROM pg_database WHERE datname = 'eoscd'")" ]; then
    psql_eoscd -d postgres -c "CREATE DATABASE eoscd"
    psql_eoscd -d eoscd -f "$here/oracle.sql" -f "$here/../src/schema.sql"
fi
echo "PostgreSQL for the Oracle client stand-in: Host=localhost;Port=$port;Username=postgres;Database=eoscd"
