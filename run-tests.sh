#!/usr/bin/env bash
# Builds everything and runs all tests on a clean machine of this kind: installs what is
# missing (Mono, PostgreSQL, Xvfb, gcc, openssl), loads the database, starts the mail
# stand-in, then `dotnet test`.
set -euo pipefail
cd "$(dirname "$0")"
ROOT=$PWD
export MONO_IOMAP=all

if ! command -v mono >/dev/null || ! command -v pg_ctlcluster >/dev/null || ! command -v xvfb-run >/dev/null \
   || ! command -v cert-sync >/dev/null || ! command -v gcc >/dev/null || ! command -v openssl >/dev/null \
   || [ ! -f /usr/share/fonts/truetype/dejavu/DejaVuSans.ttf ]; then
  apt-get update
  DEBIAN_FRONTEND=noninteractive apt-get install -y mono-complete ca-certificates-mono xvfb postgresql gcc openssl fonts-dejavu-core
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

# Mail: the SendGrid stand-in (stubs/SendGrid) on loopback port 587, serving TLS with a
# self-signed certificate for localhost (made once into .cert/). It keeps every message it
# is given in .mail/; the tests read that folder from PELRETRA_MAIL_DIR. It is stopped when
# the script ends.
CERT=$ROOT/.cert
if [ ! -f "$CERT/cert.p12" ]; then
  mkdir -p "$CERT"
  # The subject is new each time: Mono finds a trusted root by its subject, and an older
  # "CN=localhost" left in its store would be taken instead of this one.
  openssl req -x509 -newkey rsa:2048 -nodes -days 3650 \
    -subj "/O=PELRETRA mail stand-in $(date +%s)/CN=localhost" \
    -addext subjectAltName=DNS:localhost -keyout "$CERT/key.pem" -out "$CERT/cert.pem" 2>/dev/null
  openssl pkcs12 -export -legacy -in "$CERT/cert.pem" -inkey "$CERT/key.pem" \
    -out "$CERT/cert.p12" -passout pass:standin
fi
# cert-sync makes Mono's store hold the certificates it is given (the system's plus ours)
# and drops the others when it has nothing to add.
cat /etc/ssl/certs/ca-certificates.crt "$CERT/cert.pem" > "$CERT/bundle.pem"
cert-sync --quiet "$CERT/bundle.pem"
dotnet build stubs/SendGrid/SendGridStandIn.vbproj
if (exec 3<>/dev/tcp/127.0.0.1/587) 2>/dev/null; then echo "port 587 is already in use" >&2; exit 1; fi
export PELRETRA_MAIL_DIR=$ROOT/.mail/
mkdir -p "$PELRETRA_MAIL_DIR"
rm -f "$PELRETRA_MAIL_DIR"*.eml
mono stubs/SendGrid/bin/Debug/net48/SendGridStandIn.exe "$PELRETRA_MAIL_DIR" "$CERT/cert.p12" standin &
MAIL_PID=$!
trap 'kill "$MAIL_PID" 2>/dev/null || true' EXIT
for i in $(seq 30); do (exec 3<>/dev/tcp/127.0.0.1/587) 2>/dev/null && break; sleep 1; done
kill -0 "$MAIL_PID" 2>/dev/null || { echo "the mail stand-in did not start" >&2; exit 1; }

# The broker's documents and machines are Peruvian: dates dd/MM/yyyy, amounts 1,234.56.
export LANG=es_PE.UTF-8 DOTNET_CLI_UI_LANGUAGE=en
dotnet build PELRETRA.slnx

dotnet test tests/PELRETRA.Tests/PELRETRA.Tests.vbproj --no-build
