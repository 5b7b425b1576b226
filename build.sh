#!/bin/bash
# Builds the whole suite into install/: the native stand-ins, every project of Suite.sln,
# then lays the sample install files (sample/) beside the programs and makes the sample
# databases from their SQL text (sample/**/X.sql -> install/**/X, a SQLite file).
set -euo pipefail
cd "$(dirname "$0")"
ROOT=$PWD
mkdir -p install
for mk in stubs/*/Makefile; do
  make -s -C "$(dirname "$mk")" INSTALL="$ROOT/install"
done
dotnet build Suite.sln -nologo -v:q -clp:ErrorsOnly
cp -r sample/. install/
find install -name '*.sql' | while read -r sql; do
  db="${sql%.sql}"; rm -f "$db"; sqlite3 "$db" < "$sql"; rm -f "$sql"
done
echo "built into $ROOT/install"
