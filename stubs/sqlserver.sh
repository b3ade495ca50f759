#!/usr/bin/env bash
# SQL Server stand-in: SQL Server can't run here, so PostgreSQL takes the library's SQL, with
# T-SQL's two-argument isnull(x, y) added as a function. Installs PostgreSQL where it is missing,
# starts it, creates database gl from src/schema.sql and prints its connection string.
set -e
cd "$(dirname "$0")/.."
ls /usr/lib/postgresql/*/bin/postgres >/dev/null 2>&1 || { apt-get update; apt-get install -y postgresql; }
service postgresql start >/dev/null
sql() { su postgres -c "psql -q -v ON_ERROR_STOP=1 $*"; }
sql <<<"set client_min_messages=warning; alter user postgres password 'postgres'; drop database if exists gl; create database gl;"
{ cat src/schema.sql; echo "create function isnull(anycompatible, anycompatible) returns anycompatible language sql immutable as 'select coalesce(\$1, \$2)';"; } | sql -d gl
echo "Host=localhost;Username=postgres;Password=postgres;Database=gl"
