#!/usr/bin/env bash
# Builds everything, then runs the tests under Mono and Xvfb; closes with "N passed, N failed".
set -uo pipefail
cd "$(dirname "$0")/.."
dotnet build ExceladdIns.slnx -nologo -v quiet -clp:ErrorsOnly || exit 1
runner="$(dotnet nuget locals global-packages --list | sed 's/^[^:]*: *//')xunit.runner.console/2.9.3/tools/net472/xunit.console.exe"
MONO_IOMAP=all xvfb-run -a mono "$runner" tests/bin/Debug/net48/Tests.dll -parallel none | tee /tmp/xunit-out.txt
status=${PIPESTATUS[0]}
totals=$(grep -E 'Total: [0-9]+' /tmp/xunit-out.txt | tail -n 1)
total=$(sed -E 's/.*Total: ([0-9]+).*/\1/' <<<"$totals")
failed=$(( $(sed -E 's/.*Errors: ([0-9]+).*/\1/' <<<"$totals") + $(sed -E 's/.*Failed: ([0-9]+).*/\1/' <<<"$totals") ))
skipped=$(sed -E 's/.*Skipped: ([0-9]+).*/\1/' <<<"$totals")
echo "$(( ${total:-0} - failed - ${skipped:-0} )) passed, $failed failed"
[ "$status" -eq 0 ] && [ -n "$totals" ]
