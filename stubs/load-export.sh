#!/usr/bin/env bash
# STAND-IN for the Microsoft Text Driver (the export folder read through ODBC) and for the Access
# file of the historical index (read through OleDb): loads comma-separated files with a header
# row into an SQLite file, one table per file, every column TEXT, empty fields NULL (as the text
# driver gives them). The source is then read through Debian's SQLite ODBC driver
# ("Driver=SQLite3;Database=SOURCE_DB") or through stubs/OleDb.vb ("Data Source=SOURCE_DB").
# Usage:
#   stubs/load-export.sh EXPORT_DIR SOURCE_DB   every *.TXT in EXPORT_DIR, table named as the file
#                                               ("Real Property_DOCS.TXT")
#   stubs/load-export.sh FILE.csv DB            one table named as the file without .csv
#                                               (tblNewIndex.csv -> tblNewIndex)
# An existing table of the same name is replaced; other tables in the file stay.
set -euo pipefail

if [ $# -ne 2 ]; then
    echo "usage: $0 EXPORT_DIR SOURCE_DB | $0 FILE.csv DB" >&2
    exit 2
fi
src="$1"
db="$2"
mkdir -p "$(dirname "$db")"
tmp="$(mktemp /tmp/renlania-import.XXXXXX)"
trap 'rm -f "$tmp"' EXIT

# load FILE TABLE
load() {
    local file="$1" table="$2" q col
    q="${table//\"/\"\"}"
    # A UTF-8 byte order mark would become part of the first column's name.
    sed '1s/^\xEF\xBB\xBF//' "$file" > "$tmp"
    sqlite3 -bail "$db" "DROP TABLE IF EXISTS \"$q\";"
    sqlite3 -bail "$db" ".import --csv '$tmp' \"$q\""
    while IFS= read -r col; do
        col="${col//\"/\"\"}"
        sqlite3 -bail "$db" "UPDATE \"$q\" SET \"$col\" = NULL WHERE \"$col\" = '';"
    done < <(sqlite3 "$db" "SELECT name FROM pragma_table_info('${table//\'/\'\'}');")
    echo "  $table: $(sqlite3 "$db" "SELECT COUNT(*) FROM \"$q\";") rows"
}

if [ -d "$src" ]; then
    shopt -s nullglob nocaseglob
    files=("$src"/*.TXT)
    shopt -u nocaseglob
    [ ${#files[@]} -gt 0 ] || { echo "$0: no .TXT files in $src" >&2; exit 1; }
    echo "loading ${#files[@]} files from $src into $db"
    for f in "${files[@]}"; do
        load "$f" "$(basename "$f")"
    done
elif [ -f "$src" ]; then
    name="$(basename "$src")"
    echo "loading $src into $db"
    load "$src" "${name%.[cC][sS][vV]}"
else
    echo "$0: not found: $src" >&2
    exit 1
fi
