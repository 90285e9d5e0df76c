#!/bin/bash
# Makes the example for the SQL Server stand-in under ROOT (SQLSERVER_STUB_ROOT): the local
# server "localhost" with C01Admindb and C01Trans, and the cloud server "cloudsql.example" with
# an empty CloudDb. Anything made there before is replaced.
set -e
root=${1:?usage: make-example.sh ROOT}
here=$(dirname "$0")
rm -rf "$root/localhost" "$root/cloudsql.example"
mkdir -p "$root/localhost" "$root/cloudsql.example"
sqlite3 "$root/localhost/C01Admindb.db" < "$here/admindb.sql"
sqlite3 "$root/localhost/C01Trans.db" < "$here/transdb.sql"
sqlite3 "$root/cloudsql.example/CloudDb.db" "CREATE TABLE sys_procedures (name TEXT COLLATE NOCASE PRIMARY KEY, text TEXT);"
