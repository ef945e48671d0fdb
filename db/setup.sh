#!/usr/bin/env bash
# Creates the role and the database (default sk0305) on the local PostgreSQL and loads the schema
# and the reference rows, once. Usage: db/setup.sh [database]
set -euo pipefail
db=${1:-sk0305}
here=$(cd "$(dirname "$0")" && pwd)
as_pg() { if [ "$(id -un)" = postgres ]; then "$@"; else runuser -u postgres -- "$@"; fi; }
as_pg psql -qtAc "SELECT 1 FROM pg_roles WHERE rolname = 'sk0305'" | grep -q 1 ||
    as_pg psql -qc "CREATE ROLE sk0305 LOGIN PASSWORD 'sk0305'"
as_pg psql -qtAc "SELECT 1 FROM pg_database WHERE datname = '$db'" | grep -q 1 || {
    as_pg createdb -O sk0305 -E UTF8 -T template0 "$db"
    PGPASSWORD=sk0305 psql -q -h localhost -U sk0305 -d "$db" -v ON_ERROR_STOP=1 -f "$here/schema.sql" -f "$here/data.sql"
}
