#!/usr/bin/env bash
# Stand-in for the clinic's receipt-system database: starts this machine's PostgreSQL and loads stubs/orca.sql
# into the database "orca", user "orca", password "orca" (server 127.0.0.1, port 5432).
set -eu
cd "$(dirname "$0")"
command -v pg_ctlcluster >/dev/null || apt-get install -y -q postgresql
ver=$(ls /usr/lib/postgresql | sort -n | tail -1)
pg_lsclusters -h | grep -q "^$ver main" || pg_createcluster "$ver" main
pg_ctlcluster "$ver" main start 2>/dev/null || true
su postgres -c "psql -qtc \"SELECT 1 FROM pg_roles WHERE rolname='orca'\"" | grep -q 1 ||
  su postgres -c "psql -qc \"CREATE ROLE orca LOGIN PASSWORD 'orca'\""
su postgres -c "psql -qtc \"SELECT 1 FROM pg_database WHERE datname='orca'\"" | grep -q 1 ||
  su postgres -c "createdb -O orca orca"
PGPASSWORD=orca psql -q -h 127.0.0.1 -U orca -d orca -v ON_ERROR_STOP=1 -f orca.sql
