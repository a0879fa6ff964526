#!/usr/bin/env bash
# Sets up the PostgreSQL database that stands in for the host's SQL Server database.
# Needs PostgreSQL 15 installed (Debian package postgresql) and must run as root.
# Starts the cluster when it is down, creates role and database garlaren, and loads
# compat.sql and schema.sql into a freshly created database (an existing one is dropped,
# so every run starts from the same state). With --demo it also loads demo.sql.
# The database sorts text with the ICU collation de-DE, which orders like SQL Server's
# Latin1_General collations (case and umlauts in dictionary order); equality stays exact.
#
# Connection string of the result:
#   Host=127.0.0.1;Port=5432;Username=garlaren;Password=garlaren;Database=garlaren
set -euo pipefail

here="$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)"
db="${GARLAREN_DB:-garlaren}"
role=garlaren
password=garlaren

demo=0
for arg in "$@"; do
    case "$arg" in
        --demo) demo=1 ;;
        *) echo "usage: $0 [--demo]" >&2; exit 2 ;;
    esac
done

as_postgres() {
    # runs psql as the postgres superuser from a directory it may read
    (cd / && su postgres -c "PGOPTIONS='-c client_min_messages=warning' psql -X -q -v ON_ERROR_STOP=1 $*")
}

if ! pg_lsclusters -h 2>/dev/null | awk '$1 == "15" && $2 == "main" { print $4 }' | grep -q online; then
    pg_ctlcluster 15 main start
fi

# wait until the server accepts connections
for _ in $(seq 1 30); do
    if (cd / && su postgres -c "pg_isready -q"); then break; fi
    sleep 1
done

as_postgres "-d postgres" <<SQL
DO \$\$
BEGIN
    IF NOT EXISTS (SELECT 1 FROM pg_roles WHERE rolname = '$role') THEN
        CREATE ROLE $role LOGIN PASSWORD '$password';
    ELSE
        ALTER ROLE $role LOGIN PASSWORD '$password';
    END IF;
END
\$\$;
SQL

as_postgres "-d postgres -o /dev/null" <<SQL
SELECT pg_terminate_backend(pid) FROM pg_stat_activity WHERE datname = '$db' AND pid <> pg_backend_pid();
DROP DATABASE IF EXISTS $db;
CREATE DATABASE $db OWNER $role ENCODING 'UTF8' TEMPLATE template0
    LOCALE 'C.UTF-8' LOCALE_PROVIDER icu ICU_LOCALE 'de-DE';
SQL

# Load as the owner over TCP, the way the plug-ins connect, so every object belongs to it.
load() {
    PGPASSWORD="$password" PGOPTIONS='-c client_min_messages=warning' psql -X -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -p 5432 -U "$role" -d "$db" -f "$1" >/dev/null
}

load "$here/compat.sql"
load "$here/schema.sql"
load "$here/host.sql"
if [ "$demo" = 1 ]; then
    load "$here/demo.sql"
    load "$here/host-demo.sql"
fi

echo "database $db ready (demo rows: $([ "$demo" = 1 ] && echo yes || echo no))"
