#!/usr/bin/env bash
# Starts PostgreSQL when it is not running, then (re)creates the database "dynsave" with its role and
# loads src/Database/*.sql in name order: the schema and the sample data.
set -euo pipefail
cd "$(dirname "$0")/.."
if ! pg_isready -q -h 127.0.0.1; then
    pg_ctlcluster "$(ls /usr/lib/postgresql | sort -V | tail -1)" main start
    for _ in $(seq 30); do pg_isready -q -h 127.0.0.1 && break; sleep 1; done
fi
psql_admin() { su postgres -c "psql -v ON_ERROR_STOP=1 -q $*"; }
psql_admin "-c \"DROP DATABASE IF EXISTS dynsave WITH (FORCE)\""
psql_admin "-c \"DROP ROLE IF EXISTS dynsave\""
psql_admin "-c \"CREATE ROLE dynsave LOGIN PASSWORD 'dynsave'\""
psql_admin "-c \"CREATE DATABASE dynsave OWNER dynsave\""
for f in src/Database/*.sql; do
    PGPASSWORD=dynsave psql -v ON_ERROR_STOP=1 -q -h 127.0.0.1 -U dynsave -d dynsave -f "$f"
done
