#!/usr/bin/env bash
# Stand-in for the IBM i database host: starts this machine's PostgreSQL cluster, makes the login
# role and its database, and loads stubs/server.sql afresh. The login is TALNELIA_USER /
# TALNELIA_PASSWORD (both "tidreg" when unset) on localhost.
set -euo pipefail
cd "$(dirname "$0")"
user=${TALNELIA_USER:-tidreg}
password=${TALNELIA_PASSWORD:-tidreg}
export PGOPTIONS=--client-min-messages=warning

read -r version cluster _ < <(pg_lsclusters --no-header)
pg_ctlcluster "$version" "$cluster" status >/dev/null || pg_ctlcluster "$version" "$cluster" start
if ! timeout 30 bash -c 'until pg_isready -q -h localhost; do sleep 1; done'; then
  # A server left from an earlier run that no longer answers: end it and start afresh.
  pkill -KILL -u postgres -x postgres || true
  timeout 30 bash -c 'while pgrep -u postgres -x postgres >/dev/null; do sleep 1; done' || true
  pg_ctlcluster "$version" "$cluster" start
  timeout 60 bash -c 'until pg_isready -q -h localhost; do sleep 1; done'
fi

su postgres -c "psql -q -v ON_ERROR_STOP=1" <<SQL
select 'create role "$user" login' where not exists (select from pg_roles where rolname = '$user') \gexec
alter role "$user" password '$password';
drop database if exists "$user" with (force);
create database "$user" owner "$user" encoding 'UTF8' template template0;
SQL
PGPASSWORD=$password psql -q -v ON_ERROR_STOP=1 -h localhost -U "$user" -d "$user" -f server.sql
echo "stand-in server ready: localhost, login $user"
