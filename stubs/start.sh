#!/usr/bin/env bash
# STAND-IN for the Windows setup (SQL Server database, text-driver export folder, Access index,
# image share): builds RenlaNia, makes a working folder with a fresh SQLite destination, the
# sample export and historical index loaded into SQLite and a copy of the page images, points the
# program's settings (RenlaNia.exe.config) at them and starts it under Mono (under xvfb-run when
# there is no $DISPLAY).
# Usage: stubs/start.sh [--prepare]      --prepare: everything but starting the program
# RENLANIA_WORK: the working folder, default /tmp/renlania (made anew).
set -euo pipefail
here="$(cd "$(dirname "$0")" && pwd)"
work="${RENLANIA_WORK:-/tmp/renlania}"

dotnet build "$here/../src/RenlaNia.vbproj" -v q -nologo
exe_dir="$here/../src/bin/Debug/net48"
rm -rf "$work"
mkdir -p "$work/resources"
"$here/create-destination.sh" "$work/dest.db" "$work/resources"
"$here/load-export.sh" "$here/sample/export" "$work/source.db"
"$here/load-export.sh" "$here/sample/historical/tblNewIndex.csv" "$work/historical.db"
# A copy, so that "Move" leaves the sample as it is.
cp -r "$here/sample/images" "$work/images"

cat > "$exe_dir/RenlaNia.exe.config" <<EOC
<?xml version="1.0" encoding="utf-8"?>
<configuration>
  <appSettings>
    <add key="SourceConnection" value="Driver=SQLite3;Database=$work/source.db" />
    <add key="DestinationConnection" value="Data Source=$work/dest.db" />
    <add key="HistoricalIndexConnection" value="Data Source=$work/historical.db" />
    <add key="ImageSourcePath" value="$work/images" />
  </appSettings>
</configuration>
EOC
echo "settings written to $exe_dir/RenlaNia.exe.config"
[ "${1:-}" = "--prepare" ] && exit 0
cd "$exe_dir"
export MONO_IOMAP=all
if [ -z "${DISPLAY:-}" ]; then exec xvfb-run -a mono RenlaNia.exe; else exec mono RenlaNia.exe; fi
