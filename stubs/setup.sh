#!/usr/bin/env bash
# Stand-in for the Microsoft Access database engine, which this machine lacks: installs Debian's
# mdbtools ODBC driver, registers it from odbcinst.ini under the Access driver's name, and extracts
# the sample database testodbc.mdb (Debian's fp-units-db-3.2.2) into stubs/data/ (git-ignored).
set -euo pipefail
cd "$(dirname "$0")"
dpkg -s unixodbc odbc-mdbtools >/dev/null 2>&1 ||
  { apt-get update && DEBIAN_FRONTEND=noninteractive apt-get install -y unixodbc odbc-mdbtools; }
odbcinst -i -d -f odbcinst.ini
if [ ! -f data/testodbc.mdb ]; then
  tmp=$(mktemp -d)
  (cd "$tmp" && apt-get download fp-units-db-3.2.2 && dpkg-deb -x fp-units-db-3.2.2_*.deb x)
  mkdir -p data
  gunzip -c "$tmp"/x/usr/share/doc/fp-units-db/3.2.2/examples/odbc/testodbc.mdb.gz > data/testodbc.mdb
  rm -rf "$tmp"
fi
