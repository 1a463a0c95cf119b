#!/usr/bin/env bash
# Builds everything and runs all tests on a clean machine of this kind: installs what is
# missing (Mono, PostgreSQL, Xvfb, gcc, openssl), loads the database, starts the mail
# stand-in, then `dotnet test`.
set -euo pipefail
cd "$(dirname "$0")"
ROOT=$PWD
export MONO_IOMAP=all
# The broker's documents and machines are Peruvian: dates dd/MM/yyyy, amounts 1,234.56.
export LANG=es_PE.UTF-8 DOTNET_CLI_UI_LANGUAGE=en

if ! command -v mono >/dev/null || ! command -v pg_ctlcluster >/dev/null || ! command -v xvfb-run >/dev/null \
   || ! command -v cert-sync >/dev/null || ! command -v gcc >/dev/null || ! command -v openssl >/dev/null; then
  apt-get update
  DEBIAN_FRONTEND=noninteractive apt-get install -y mono-complete ca-certificates-mono xvfb postgresql gcc openssl
fi

# PostgreSQL: a fresh database with the schema, its rows and the classification rules.
PGVER=$(ls /usr/lib/postgresql | sort -n | tail -1)
pg_lsclusters -h | grep -q online || pg_ctlcluster "$PGVER" main start
for i in $(seq 30); do su postgres -c "psql -qtAc 'select 1'" >/dev/null 2>&1 && break; sleep 1; done
su postgres -c "psql -q" <<'SQL'
DO $$ BEGIN IF NOT EXISTS (SELECT FROM pg_roles WHERE rolname = 'pelretra') THEN
  CREATE ROLE pelretra LOGIN PASSWORD 'pelretra'; END IF; END $$;
DROP DATABASE IF EXISTS pelretra;
CREATE DATABASE pelretra OWNER pelretra ENCODING 'UTF8' TEMPLATE template0;
SQL
for f in CapaNegocio/sql/*.sql; do
  PGPASSWORD=pelretra psql -q -h localhost -U pelretra -d pelretra -v ON_ERROR_STOP=1 -f "$f"
done

dotnet build PELRETRA.slnx

dotnet test tests/PELRETRA.Tests/PELRETRA.Tests.vbproj --no-build
