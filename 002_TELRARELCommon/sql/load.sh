#!/bin/bash
# Loads the TELRAREL database into this machine's PostgreSQL from the SQL files beside this script,
# from scratch: the role telrarel (password telrarel) and the database telrarel are created when
# missing, then the schema is dropped and every file is loaded in name order in one transaction.
# Run as root or as postgres: the role and database are made through the local socket as postgres,
# the load goes over TCP to 127.0.0.1:5432 as telrarel. TELRAREL_DB=name loads another database
# (the SqlClient stand-in then opens that one), so that two copies can be worked on side by side.
set -e
DB=${TELRAREL_DB:-telrarel}
cd "$(dirname "$0")"
unset PGHOST

as_postgres() {
    if [ "$(id -un)" = postgres ]; then "$@"; else su postgres -c "$(printf '%q ' "$@")"; fi
}

as_postgres psql -X -q -v ON_ERROR_STOP=1 -d postgres <<SQL
SELECT 'CREATE ROLE telrarel LOGIN CREATEROLE PASSWORD ''telrarel''' WHERE NOT EXISTS (SELECT FROM pg_roles WHERE rolname = 'telrarel')
\gexec
SELECT 'CREATE DATABASE $DB OWNER telrarel' WHERE NOT EXISTS (SELECT FROM pg_database WHERE datname = '$DB')
\gexec
SQL

as_postgres psql -X -q -v ON_ERROR_STOP=1 -d "$DB" -c "SET client_min_messages = warning; DROP SCHEMA IF EXISTS public CASCADE; CREATE SCHEMA public AUTHORIZATION telrarel;"

export PGPASSWORD=telrarel
{ echo "SET client_min_messages = warning;"; cat [0-9]*.sql; } \
    | psql -X -q -1 -v ON_ERROR_STOP=1 -h 127.0.0.1 -p 5432 -U telrarel -d "$DB" >/dev/null
