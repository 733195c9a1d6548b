#!/usr/bin/env bash
# Builds the page and the tests, then runs the tests under Mono with xUnit's console runner. The tests
# start the program themselves, as start.sh does, on loopback. Extra arguments go to the runner.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build src/App.vbproj -nologo -v q
dotnet build tests/Tests.vbproj -nologo -v q
exec mono "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
    tests/bin/Debug/net48/Tests.dll -parallel none -noshadow -noappdomain "$@"
