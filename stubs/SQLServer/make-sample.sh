#!/bin/sh
# Part of the SQL Server stand-in (see OleDb.vb): makes the stand-in server's master database and
# its Sample database, in the folder given, else in $SQLSERVER_STANDIN_DATA, else in ~/.sqlserver-standin.
set -e
here=$(cd "$(dirname "$0")" && pwd)
dir=${1:-${SQLSERVER_STANDIN_DATA:-$HOME/.sqlserver-standin}}
mkdir -p "$dir"
rm -f "$dir/master.db" "$dir/Sample.db"
sqlite3 "$dir/master.db" < "$here/master.sql"
cat "$here/catalog.sql" "$here/sample.sql" | sqlite3 "$dir/Sample.db"
