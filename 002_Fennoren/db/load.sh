#!/usr/bin/env bash
# Starts PostgreSQL and creates the database fennoren anew from schema.sql and data.sql.
set -e
cd "$(dirname "$0")"
pg_ctlcluster 15 main status >/dev/null || pg_ctlcluster 15 main start
runuser -u postgres -- psql -q -v ON_ERROR_STOP=1 <<'SQL'
SET client_min_messages TO warning;
SELECT 'CREATE ROLE fennoren LOGIN PASSWORD ''fennoren''' WHERE NOT EXISTS (SELECT FROM pg_roles WHERE rolname = 'fennoren')\gexec
DROP DATABASE IF EXISTS fennoren WITH (FORCE);
CREATE DATABASE fennoren OWNER fennoren;
SQL
PGPASSWORD=fennoren psql -q -v ON_ERROR_STOP=1 -h localhost -U fennoren -d fennoren -f schema.sql -f data.sql
