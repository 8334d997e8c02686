#!/usr/bin/env bash
# Stand-in database: starts PostgreSQL 15 on 127.0.0.1:${PGPORT:-5432} when none answers (a cluster in a
# temporary folder, owned by the postgres user), then, given a name, creates that database afresh from the
# *.sql files beside this script, in name order.
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
bin=/usr/lib/postgresql/15/bin
port=${PGPORT:-5432}
if ! "$bin/pg_isready" -q -h 127.0.0.1 -p "$port"; then
  data=${PGDATA_DIR:-/tmp/custcommon-pg}
  if [ ! -s "$data/PG_VERSION" ]; then
    mkdir -p "$data" && chown postgres "$data"
    su postgres -c "$bin/initdb -A trust -U postgres -E UTF8 -D '$data'" >/dev/null
  fi
  # No server answers, so a lock file left by one that was stopped without a shutdown is stale.
  rm -f "$data/postmaster.pid" "/tmp/.s.PGSQL.$port.lock"
  su postgres -c "$bin/pg_ctl -D '$data' -l '$data/log' -o '-h 127.0.0.1 -p $port -k /tmp' -w start" >/dev/null
fi
if [ -n "${1:-}" ]; then
  export PGOPTIONS="-c client_min_messages=warning"
  psql="psql -X -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -p $port -U postgres"
  $psql -d postgres -c "DROP DATABASE IF EXISTS \"$1\" WITH (FORCE)" -c "CREATE DATABASE \"$1\""
  for f in "$here"/*.sql; do $psql -d "$1" -f "$f" >/dev/null; done
fi
