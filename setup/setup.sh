#!/usr/bin/env bash
# Lays out the installation tree the programs read: copies setup/tree into the target folder
# (default: .run/G7ROOT beside the solution), builds each *.sql there into an SQLite database
# file of the same name (X.sql -> X.db, X.mdb.sql -> X.mdb, X.MDB.sql -> X.MDB), and starts an
# empty unixODBC odbc.ini in which GBasic.GDsn registers its DSNs. Prints the settings to export.
set -eu
here="$(cd "$(dirname "$0")" && pwd)"
target="${1:-$here/../.run/G7ROOT}"
mkdir -p "$target"; target="$(cd "$target" && pwd)"
cp -r "$here/tree/." "$target/"
find "$target" -name '*.sql' | while read -r sql; do
  db="${sql%.sql}"; case "$db" in *.mdb|*.MDB|*.db) ;; *) db="$db.db" ;; esac
  rm -f "$db"; sqlite3 "$db" < "$sql"; rm -f "$sql"
done
: > "$target/odbc.ini"
echo "export G7ROOT=\"$target\" ODBCINI=\"$target/odbc.ini\" MONO_IOMAP=all"
