#!/bin/bash
# Builds the whole suite into install/: the native stand-ins, every project of Suite.sln,
# then lays the sample install files (sample/) beside the programs and makes the sample
# databases from their SQL text (sample/**/X.sql -> install/**/X, a SQLite file, then
# sample/**/X.d/*.sql, each part's additions to it).
set -euo pipefail
cd "$(dirname "$0")"
ROOT=$PWD
mkdir -p install
for mk in stubs/*/Makefile; do
  make -s -C "$(dirname "$mk")" INSTALL="$ROOT/install"
done
dotnet build Suite.sln -nologo -v:q -clp:ErrorsOnly
cp -r sample/. install/
# A database made of additions alone starts empty at each build.
find install -type d -name '*.d' | while read -r dir; do [ -f "${dir%.d}.sql" ] || rm -f "${dir%.d}"; done
find install -name '*.sql' -not -path '*.d/*' | while read -r sql; do
  db="${sql%.sql}"; rm -f "$db"; sqlite3 "$db" < "$sql"; rm -f "$sql"
done
# X.d/*.sql: each part's additions to the shared database X (tables, columns, rows), in name order.
find install -type d -name '*.d' | sort | while read -r dir; do
  db="${dir%.d}"; cat "$dir"/*.sql | sqlite3 "$db" 2>/dev/null || true; rm -rf "$dir"
done
echo "built into $ROOT/install"
