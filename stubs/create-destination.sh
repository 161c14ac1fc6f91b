#!/usr/bin/env bash
# STAND-IN for the SQL Server destination database: creates a fresh SQLite file from the T-SQL
# schema (src/schema.sql or src/Schema/*.sql), for the SqlClient stand-in (stubs/SqlClient.vb).
# Usage: stubs/create-destination.sh DEST_DB RESOURCE_DIR [SCHEMA_SQL...]
#   DEST_DB       SQLite file to create (an existing one is replaced)
#   RESOURCE_DIR  written to Options.resource_path (images are copied under RESOURCE_DIR/Images)
#   SCHEMA_SQL    T-SQL schema files, run in the order given; default src/schema.sql of this
#                 repository, or else src/Schema/Tables.sql, then the other src/Schema/*.sql
# T-SQL -> SQLite (sed): INT IDENTITY(1,1) [NOT NULL] PRIMARY KEY -> INTEGER PRIMARY KEY AUTOINCREMENT,
# text columns get COLLATE NOCASE (SQL Server's default collation ignores case),
# GO lines end statements, [dbo]./dbo. dropped, N'x' -> 'x', (MAX) dropped, CLUSTERED and
# ON [PRIMARY] dropped, DEFAULT GETDATE() -> DEFAULT (datetime('now','localtime')),
# SET IDENTITY_INSERT/SET NOCOUNT/USE lines dropped; a ';' is put before each line that
# starts a new CREATE/INSERT/UPDATE/DELETE/ALTER/DROP statement, so GO-less batches work too.
set -euo pipefail

if [ $# -lt 2 ]; then
    echo "usage: $0 DEST_DB RESOURCE_DIR [SCHEMA_SQL...]" >&2
    exit 2
fi
here="$(cd "$(dirname "$0")" && pwd)"
dest="$1"
resource="$2"
shift 2
schemas=("$@")
if [ ${#schemas[@]} -eq 0 ]; then
    srcdir="$(cd "$here/../src" && pwd)"
    if [ -f "$srcdir/schema.sql" ]; then
        schemas=("$srcdir/schema.sql")
    else
        [ -f "$srcdir/Schema/Tables.sql" ] && schemas=("$srcdir/Schema/Tables.sql")
        for f in "$srcdir"/Schema/*.sql; do
            [ -f "$f" ] && [ "$f" != "$srcdir/Schema/Tables.sql" ] && schemas+=("$f")
        done
    fi
fi
[ ${#schemas[@]} -gt 0 ] || { echo "$0: no schema: src/schema.sql or src/Schema/*.sql" >&2; exit 1; }
for f in "${schemas[@]}"; do
    [ -f "$f" ] || { echo "$0: schema not found: $f" >&2; exit 1; }
done

translated="$(mktemp /tmp/renlania-schema.XXXXXX.sql)"
trap 'rm -f "$translated"' EXIT

sed -E \
    -e 's/\r$//' \
    -e 's/\[dbo\]\.//Ig; s/(^|[^[:alnum:]_])dbo\./\1/Ig' \
    -e 's/\bINT[[:space:]]+IDENTITY[[:space:]]*\([[:space:]]*[0-9]+[[:space:]]*,[[:space:]]*[0-9]+[[:space:]]*\)([[:space:]]+NOT[[:space:]]+NULL)?[[:space:]]+PRIMARY[[:space:]]+KEY([[:space:]]+CLUSTERED)?/INTEGER PRIMARY KEY AUTOINCREMENT/Ig' \
    -e 's/\bINT[[:space:]]+NOT[[:space:]]+NULL[[:space:]]+IDENTITY[[:space:]]*\([[:space:]]*[0-9]+[[:space:]]*,[[:space:]]*[0-9]+[[:space:]]*\)[[:space:]]+PRIMARY[[:space:]]+KEY([[:space:]]+CLUSTERED)?/INTEGER PRIMARY KEY AUTOINCREMENT/Ig' \
    -e 's/\((MAX)\)//Ig' \
    -e 's/[[:space:]]+(NON)?CLUSTERED\b//Ig' \
    -e 's/[[:space:]]+ON[[:space:]]+\[PRIMARY\]//Ig' \
    -e "s/DEFAULT[[:space:]]*\(?[[:space:]]*GETDATE[[:space:]]*\([[:space:]]*\)[[:space:]]*\)?/DEFAULT (datetime('now','localtime'))/Ig" \
    -e "s/(^|[^[:alnum:]_'])N'/\1'/g" \
    -e 's/^[[:space:]]*INSERT[[:space:]]+([^I[:space:]]|I[^N])/INSERT INTO \1/I' \
    -e '/^[[:space:]]*(SET[[:space:]]+(IDENTITY_INSERT|NOCOUNT|ANSI_NULLS|QUOTED_IDENTIFIER)|USE[[:space:]])/Id' \
    -e 's/^[[:space:]]*GO[[:space:]]*;?[[:space:]]*$/;/I' \
    -e 's/^([[:space:]]*(CREATE[[:space:]]+(TABLE|UNIQUE|INDEX|VIEW)|INSERT[[:space:]]+INTO|UPDATE[[:space:]]+[^[:space:]]+[[:space:]]+SET|DELETE[[:space:]]+FROM|ALTER[[:space:]]+TABLE|DROP[[:space:]]+TABLE)\b)/;\n\1/I' \
    "${schemas[@]}" |
    perl -pe 's/(^|[(,])(\s*\[?\w+\]?\s+N?(?:VARCHAR|CHAR|TEXT)(?:\s*\(\s*\d+\s*\))?)(?![\w(])/$1$2 COLLATE NOCASE/gi' \
    > "$translated"

# The resource path (quotes doubled for SQL) and WAL, so several connections can share the file.
res_sql="${resource//\'/\'\'}"
{
    echo ";"
    echo "UPDATE Options SET OptionValue = '$res_sql' WHERE OptionKey = 'resource_path';"
} >> "$translated"

mkdir -p "$(dirname "$dest")"
rm -f "$dest" "$dest-wal" "$dest-shm" "$dest-journal"
if ! sqlite3 -bail "$dest" < "$translated" > /dev/null; then
    cp "$translated" "$dest.failed.sql"
    echo "$0: the translated schema failed; it is kept in $dest.failed.sql" >&2
    exit 1
fi
sqlite3 "$dest" "PRAGMA journal_mode=WAL;" > /dev/null
rows="$(sqlite3 "$dest" "SELECT COUNT(*) FROM Options WHERE OptionKey = 'resource_path';")"
[ "$rows" -ge 1 ] || echo "$0: warning: the schema has no Options row 'resource_path'" >&2
echo "created $dest ($(sqlite3 "$dest" "SELECT COUNT(*) FROM sqlite_master WHERE type='table' AND name <> 'sqlite_sequence';") tables), resource_path=$resource"
