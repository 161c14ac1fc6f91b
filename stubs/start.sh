#!/usr/bin/env bash
# STAND-IN for the Windows setup (SQL Server database, text-driver export folder, Access index,
# image share): builds RenlaNia, makes a working folder with a fresh SQLite destination, the
# export and the historical index loaded into SQLite and a copy of the page images, points the
# program's settings (RenlaNia.exe.config appSettings) at them and starts it under Mono
# (under xvfb-run when there is no $DISPLAY).
# Usage: stubs/start.sh [--prepare]      --prepare: everything but starting the program
# Environment (all optional):
#   RENLANIA_WORK        working folder, default /tmp/renlania (dest.db, source.db,
#                        historical.db, images/, resources/ are made anew in it)
#   RENLANIA_EXPORT      export folder of *.TXT, default stubs/sample/export
#   RENLANIA_HISTORICAL  tblNewIndex csv, default stubs/sample/historical/tblNewIndex.csv
#   RENLANIA_IMAGES      page images, default stubs/sample/images (copied, so "move" leaves them)
set -euo pipefail

here="$(cd "$(dirname "$0")" && pwd)"
repo="$(cd "$here/.." && pwd)"
work="${RENLANIA_WORK:-/tmp/renlania}"
export_dir="${RENLANIA_EXPORT:-$here/sample/export}"
historical="${RENLANIA_HISTORICAL:-$here/sample/historical/tblNewIndex.csv}"
images="${RENLANIA_IMAGES:-$here/sample/images}"

dotnet build "$repo/src/RenlaNia.vbproj" -v q -nologo
exe_dir="$repo/src/bin/Debug/net48"
[ -f "$exe_dir/RenlaNia.exe" ] || { echo "$0: $exe_dir/RenlaNia.exe not built" >&2; exit 1; }

mkdir -p "$work"
work="$(cd "$work" && pwd)"
"$here/create-destination.sh" "$work/dest.db" "$work/resources"
"$here/load-export.sh" "$export_dir" "$work/source.db"
"$here/load-export.sh" "$historical" "$work/historical.db"
rm -rf "$work/images" "$work/resources"
mkdir -p "$work/resources"
cp -r "$images" "$work/images"

# appSettings: the four keys the program reads, in the built config (the rest of it stays).
config="$exe_dir/RenlaNia.exe.config"
if [ ! -f "$config" ]; then
    cat > "$config" <<'EOF'
<?xml version="1.0" encoding="utf-8"?>
<configuration>
  <appSettings>
    <add key="SourceConnection" value="" />
    <add key="DestinationConnection" value="" />
    <add key="HistoricalIndexConnection" value="" />
    <add key="ImageSourcePath" value="" />
  </appSettings>
</configuration>
EOF
fi
set_setting() {
    local key="$1" value="$2"
    value="${value//&/&amp;}"; value="${value//</&lt;}"; value="${value//\"/&quot;}"
    value="${value//\\/\\\\}"; value="${value//|/\\|}"; value="${value//&/\\&}"
    grep -q "key=\"$key\"" "$config" || { echo "$0: $config has no setting $key" >&2; exit 1; }
    sed -i -E "s|(<add[[:space:]]+key=\"$key\"[[:space:]]+value=\")[^\"]*(\")|\1$value\2|" "$config"
}
set_setting SourceConnection "Driver=SQLite3;Database=$work/source.db"
set_setting DestinationConnection "Data Source=$work/dest.db"
set_setting HistoricalIndexConnection "Data Source=$work/historical.db"
set_setting ImageSourcePath "$work/images"
echo "settings in $config:"
grep -E 'key="(SourceConnection|DestinationConnection|HistoricalIndexConnection|ImageSourcePath)"' "$config"

if [ "${1:-}" = "--prepare" ]; then
    exit 0
fi
cd "$exe_dir"
export MONO_IOMAP=all
if [ -z "${DISPLAY:-}" ]; then
    exec xvfb-run -a mono RenlaNia.exe
else
    exec mono RenlaNia.exe
fi
