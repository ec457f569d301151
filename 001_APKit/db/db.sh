#!/usr/bin/env bash
# db.sh init|start|stop: a throwaway PostgreSQL 15 cluster on 127.0.0.1 (port APKIT_PGPORT,
# default 54320) standing in for the shop's SQL Server. init makes it anew and starts it: the
# logins the program uses (any password is taken), BKSQL and FIBO built from schema.sql, and the
# other databases cmdCheckDB offers, empty. stop and start stop and start the cluster as it is.
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
bin=/usr/lib/postgresql/15/bin
data=/tmp/apkit-pg
port=${APKIT_PGPORT:-54320}
case "${1:-}" in
init)
    "$0" stop 2> /dev/null || true
    rm -rf "$data" && install -d -o postgres "$data"
    su postgres -c "$bin/initdb -D $data -A trust -U postgres -E UTF8" > /dev/null
    "$0" start
    psql="$bin/psql -h 127.0.0.1 -p $port -U postgres -v ON_ERROR_STOP=1 -q"
    $psql -c 'CREATE ROLE idsa SUPERUSER LOGIN' -c 'CREATE ROLE sa SUPERUSER LOGIN' -c 'CREATE ROLE "<user>" SUPERUSER LOGIN'
    for db in BKSQL FIBO BK35MENU BTR BTRMENU FIBOMENU; do $psql -c "CREATE DATABASE \"$db\""; done
    for db in BKSQL FIBO; do $psql -d "$db" -f "$here/schema.sql"; done
    ;;
start)
    # A stop still under way (its postmaster.pid not yet gone) is waited for, up to 10 seconds.
    for i in $(seq 50); do [ -f "$data/postmaster.pid" ] || break; sleep 0.2; done
    su postgres -c "$bin/pg_ctl -D $data -o '-c listen_addresses=127.0.0.1 -p $port -k /tmp' -l $data/log -w start" > /dev/null
    ;;
stop)
    su postgres -c "$bin/pg_ctl -D $data -m fast stop" > /dev/null
    ;;
*)
    echo "usage: $0 init|start|stop" >&2; exit 2
    ;;
esac
