#!/bin/bash
# Prepares Debian's PostgreSQL 15 for the SQL Server stand-in (run as root; idempotent).
set -e
if ! pg_lsclusters -h | grep -q '^15 *main'; then pg_createcluster 15 main; fi
pg_ctlcluster 15 main start >/dev/null 2>&1 || pg_ctlcluster 15 main status >/dev/null
for i in $(seq 1 30); do su postgres -c "psql -qAtc 'select 1'" >/dev/null 2>&1 && break; sleep 1; done
psql_su() { su postgres -c "PGOPTIONS='-c client_min_messages=warning' psql -v ON_ERROR_STOP=1 -qAt $*"; }
[ "$(psql_su "-c \"select 1 from pg_roles where rolname='vehiclestats'\"")" = 1 ] ||
  psql_su "-c \"create role vehiclestats login password 'vehiclestats'\""
# --reset: start from an empty database (for loading src/SQL/VehicleStats.sql again)
if [ "$1" = "--reset" ]; then psql_su "-c \"drop database if exists vehiclestats with (force)\""; fi
[ "$(psql_su "-c \"select 1 from pg_database where datname='vehiclestats'\"")" = 1 ] ||
  psql_su "-c \"create database vehiclestats owner vehiclestats encoding 'UTF8' template template0\""
# T-SQL compares bit columns with 1/0 and inserts 1/0 into them: let integer convert to boolean implicitly.
psql_su "-d vehiclestats -c \"update pg_cast set castcontext='i' where castsource='int4'::regtype and casttarget='bool'::regtype\""
echo "PostgreSQL ready: database vehiclestats, role vehiclestats"
