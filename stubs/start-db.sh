#!/usr/bin/env bash
# Stand-in for the accounting system's database server: starts PostgreSQL and (re)creates the database
# optima from optima.sql beside this script (the connection string Optima in src/App.config points at it).
set -e
cd "$(dirname "$0")"
pg_ctlcluster 15 main start 2>/dev/null || true
as_postgres() { runuser -u postgres -- psql -q -v ON_ERROR_STOP=1 -c "$1"; }
as_postgres "DROP DATABASE IF EXISTS optima WITH (FORCE)"
runuser -u postgres -- psql -q -tc "SELECT 1 FROM pg_roles WHERE rolname = 'optima'" | grep -q 1 \
  || as_postgres "CREATE ROLE optima LOGIN PASSWORD 'optima'"
as_postgres "CREATE DATABASE optima OWNER optima"
PGPASSWORD=optima psql -q -h localhost -U optima -d optima -v ON_ERROR_STOP=1 -f optima.sql
