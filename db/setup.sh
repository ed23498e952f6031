#!/usr/bin/env bash
# Starts PostgreSQL when it is not running, creates the local role and database that the
# connection strings name, and loads db/schema.sql afresh. Run as root.
set -euo pipefail
cd "$(dirname "$0")"
pg_lsclusters -h | while read -r version cluster _ status _; do
    [ "$status" = online ] || pg_ctlcluster "$version" "$cluster" start
done
runuser -u postgres -- psql -q -v ON_ERROR_STOP=1 <<'SQL'
DO $$ BEGIN
    IF NOT EXISTS (SELECT FROM pg_roles WHERE rolname = 'transformxml') THEN
        CREATE ROLE transformxml LOGIN PASSWORD 'transformxml';
    END IF;
END $$;
SQL
runuser -u postgres -- dropdb --if-exists --force transformxml
runuser -u postgres -- createdb -O transformxml transformxml
PGPASSWORD=transformxml psql -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -U transformxml -d transformxml -f schema.sql
