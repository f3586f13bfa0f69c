#!/usr/bin/env bash
# Builds the whole suite, the stand-ins in stubs/ included, and runs every test project under Mono
# on the display in $DISPLAY (an Xvfb one). Ends with "N passed, N failed"; fails when a test
# fails or none ran.
set -uo pipefail
cd "$(dirname "$0")/.."
dotnet build TELDEDOR.HostTools.slnx -nologo -v q -clp:ErrorsOnly || exit 1
runner="$HOME/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
# The programs keep their settings in Mono's registry under $HOME: tests get a fresh one.
export HOME="$(mktemp -d)" MONO_IOMAP=all
log="$HOME/xunit.log"
mono "$runner" tests/*/bin/Debug/*.Tests.dll -noshadow -parallel none 2>&1 | tee "$log"
status=${PIPESTATUS[0]}
total=$(grep -oE 'Total: +[0-9]+' "$log" | awk '{s+=$2} END {print s+0}')
failed=$(grep -oE '(Errors|Failed): +[0-9]+' "$log" | awk '{s+=$2} END {print s+0}')
echo "$((total - failed)) passed, $failed failed"
[ "$status" -eq 0 ] && [ "$total" -gt 0 ] && [ "$failed" -eq 0 ]
