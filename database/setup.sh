#!/usr/bin/env bash
# Installs PostgreSQL from Debian where it is missing, starts it, and makes the role stampe with the
# databases stampeperiodiche (the program's) and stampeperiodiche_test (the tests'), each with the schema.
# Safe to run twice. Run as root.
set -euo pipefail
cd "$(dirname "$0")"
if ! command -v pg_lsclusters >/dev/null; then
    apt-get update -q && DEBIAN_FRONTEND=noninteractive apt-get install -y -q postgresql
fi
versione=$(ls /usr/lib/postgresql | sort -n | tail -n 1)
pg_lsclusters -h | grep -q . || pg_createcluster "$versione" main
cluster=$(pg_lsclusters -h | head -n 1 | awk '{print $1, $2}')
pg_ctlcluster $cluster status >/dev/null || pg_ctlcluster $cluster start
come_postgres() { runuser -u postgres -- psql -q -v ON_ERROR_STOP=1 "$@"; }
[ "$(come_postgres -tAc "SELECT 1 FROM pg_roles WHERE rolname = 'stampe'")" = 1 ] ||
    come_postgres -c "CREATE ROLE stampe LOGIN PASSWORD 'stampe'"
for db in stampeperiodiche stampeperiodiche_test; do
    [ "$(come_postgres -tAc "SELECT 1 FROM pg_database WHERE datname = '$db'")" = 1 ] ||
        come_postgres -c "CREATE DATABASE $db OWNER stampe"
    PGPASSWORD=stampe psql -q -v ON_ERROR_STOP=1 -h localhost -U stampe -d "$db" -f schema.sql
done
