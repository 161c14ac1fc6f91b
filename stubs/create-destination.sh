#!/usr/bin/env bash
# STAND-IN for the SQL Server destination database: creates a fresh SQLite file from the T-SQL
# schema (src/Schema/Tables.sql, then src/Schema/Lookups.sql), for the SqlClient stand-in
# (stubs/SqlClient.vb), and points Options.resource_path at RESOURCE_DIR.
# Usage: stubs/create-destination.sh DEST_DB RESOURCE_DIR
# T-SQL -> SQLite: INT IDENTITY(1,1) PRIMARY KEY -> INTEGER PRIMARY KEY AUTOINCREMENT (so
# sqlite_sequence holds what IDENT_CURRENT gives), GO lines end statements, text columns get
# COLLATE NOCASE (SQL Server's default collation ignores case).
set -euo pipefail
[ $# -eq 2 ] || { echo "usage: $0 DEST_DB RESOURCE_DIR" >&2; exit 2; }
schema="$(cd "$(dirname "$0")/../src/Schema" && pwd)"
dest="$1"
mkdir -p "$(dirname "$dest")"
rm -f "$dest" "$dest-wal" "$dest-shm"
{
    sed -E -e 's/INT IDENTITY\(1,1\) PRIMARY KEY/INTEGER PRIMARY KEY AUTOINCREMENT/I' -e 's/^GO$//' \
        -e 's/(NVARCHAR\([0-9]+\))/\1 COLLATE NOCASE/g' "$schema/Tables.sql" "$schema/Lookups.sql"
    echo "UPDATE Options SET OptionValue = '${2//\'/\'\'}' WHERE OptionKey = 'resource_path';"
    echo "PRAGMA journal_mode=WAL;"
} | sqlite3 -bail "$dest" > /dev/null
echo "created $dest, resource_path=$2"
