#!/usr/bin/env bash
# Builds RenlaNia and its tests and runs them under Mono, in a virtual X display.
set -euo pipefail
cd "$(dirname "$0")/.."
dotnet build tests/RenlaNia.Tests/RenlaNia.Tests.vbproj -v q -nologo
export MONO_IOMAP=all RENLANIA_REPO="$PWD"
timeout 900 xvfb-run -a mono "${NUGET_PACKAGES:-$HOME/.nuget/packages}"/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe \
    tests/RenlaNia.Tests/bin/Debug/net48/RenlaNia.Tests.dll -parallel none "$@"
