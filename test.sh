#!/bin/sh
# Builds and runs the tests: a fresh database with the schema and tests/seed.sql, the site
# started by start.sh, then dotnet test; stops what it started.
set -e
cd "$(dirname "$0")"
STARTED_DB=
mysqladmin ping >/dev/null 2>&1 || { service mariadb start >/dev/null; STARTED_DB=yes; }
trap './start.sh stop; [ -z "$STARTED_DB" ] || service mariadb stop >/dev/null' EXIT
mysql -e "DROP DATABASE IF EXISTS pharmacy"
./start.sh
mysql pharmacy < tests/seed.sql
dotnet test tests/Tests.vbproj -nologo
