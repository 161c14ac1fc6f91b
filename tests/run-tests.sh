#!/usr/bin/env bash
# Builds RenlaNia and its tests and runs them under Mono, in a virtual X display.
set -euo pipefail
cd "$(dirname "$0")/.."
dotnet build tests/RenlaNia.Tests/RenlaNia.Tests.vbproj -v q -nologo
out=tests/RenlaNia.Tests/bin/Debug/net48
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net472"
# The tests run without an app domain of their own: Mono can hang unloading one that ran
# Windows Forms. The runner then reads the tests' settings as its own configuration.
cp "$runner"/xunit.console.exe "$runner"/*.dll "$out"/
cp "$out"/RenlaNia.Tests.dll.config "$out"/xunit.console.exe.config
# Xvfb picks a free display and writes its number once it accepts connections.
display_file="$(mktemp)"
Xvfb -displayfd 3 -screen 0 1280x1024x24 -nolisten tcp 3>"$display_file" 2>/dev/null &
xvfb=$!
trap 'kill $xvfb; rm -f "$display_file"' EXIT
for _ in $(seq 100); do [ -s "$display_file" ] && break; sleep 0.1; done
export DISPLAY=":$(head -1 "$display_file")" MONO_IOMAP=all RENLANIA_REPO="$PWD"
timeout 900 mono "$out"/xunit.console.exe "$out"/RenlaNia.Tests.dll -noappdomain -parallel none "$@"
