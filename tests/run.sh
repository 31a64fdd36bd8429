#!/usr/bin/env bash
# Builds Sync, the program, stubs/ and the tests, then runs every test under Mono.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build Tests.vbproj -nologo -v q -clp:ErrorsOnly
runner="$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
export MONO_IOMAP=all LANG=es_ES.UTF-8 HOME="$(mktemp -d)"
set +e
xvfb-run -a mono "$runner" bin/Debug/net48/Tests.dll -noappdomain -parallel none | tee "$HOME/out.txt"
rc=${PIPESTATUS[0]}
awk -F'[:,] *' '/Tests  Total/ { print $2 - $4 - $6 - $8 " passed, " $4 + $6 " failed, " $8 " skipped" }' "$HOME/out.txt"
exit $rc
