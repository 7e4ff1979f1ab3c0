#!/usr/bin/env bash
# Part of the System.Data.OracleClient stand-in: the ledger database on this machine's PostgreSQL.
# Starts PostgreSQL, creates the login sysadm with the given password and the database of the given name,
# and loads oracle.sql (nvl, to_char) and the ageing report's schema.
# Usage: stubs/OracleClient/setup-db.sh DATABASE PASSWORD
set -e
here="$(cd "$(dirname "$0")" && pwd)"
service postgresql start >/dev/null
runuser -u postgres -- psql -q -v ON_ERROR_STOP=1 -v db="$1" -v pw="$2" <<'SQL'
select format('create role sysadm login') where not exists (select from pg_roles where rolname = 'sysadm') \gexec
select format('alter role sysadm password %L', :'pw') \gexec
select format('create database %I owner sysadm', :'db') where not exists (select from pg_database where datname = :'db') \gexec
SQL
PGOPTIONS="-c client_min_messages=warning" PGPASSWORD="$2" psql -q -v ON_ERROR_STOP=1 -h localhost -U sysadm -d "$1" -f "$here/oracle.sql" -f "$here/../../Excel/schema.sql"
