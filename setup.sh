#!/usr/bin/env bash
# Installs and starts what HS0502 needs on a clean Debian machine (run as root):
# Mono, Xvfb, PostgreSQL with the hs0502 role and database and the schema, CUPS with a cups-pdf queue.
set -euo pipefail
cd "$(dirname "$0")"

export DEBIAN_FRONTEND=noninteractive
apt-get update -qq
apt-get install -y -qq mono-complete xvfb xauth x11-utils xdotool postgresql cups printer-driver-cups-pdf \
    fonts-ipafont-gothic poppler-utils >/dev/null

# PostgreSQL: the role and database named in src/INI/共通初期設定.xml
pg_ctlcluster 15 main start 2>/dev/null || true
until pg_isready -q -h 127.0.0.1; do sleep 1; done
su postgres -c "psql -qtc \"SELECT 1 FROM pg_roles WHERE rolname='hs0502'\"" | grep -q 1 ||
    su postgres -c "psql -qc \"CREATE ROLE hs0502 LOGIN PASSWORD 'hs0502'\""
su postgres -c "psql -qtc \"SELECT 1 FROM pg_database WHERE datname='hs0502'\"" | grep -q 1 ||
    su postgres -c "createdb -O hs0502 -E UTF8 -T template0 hs0502"
PGPASSWORD=hs0502 PGOPTIONS="-c client_min_messages=warning" psql -q -h 127.0.0.1 -U hs0502 -d hs0502 -v ON_ERROR_STOP=1 -f src/HS0502.sql >/dev/null

# CUPS: cups-pdf queues PDF (the default printer) and PDF2 (to choose in 設定)
pgrep -x cupsd >/dev/null || cupsd
until lpstat -r 2>/dev/null | grep -q "is running"; do sleep 1; done
for q in PDF PDF2; do
    lpstat -p $q >/dev/null 2>&1 || lpadmin -p $q -E -v cups-pdf:/ -m lsb/usr/cups-pdf/CUPS-PDF_opt.ppd 2>/dev/null
done
lpadmin -d PDF
lpoptions -d PDF >/dev/null
