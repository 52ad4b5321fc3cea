#!/bin/bash
# Builds everything and runs the xunit tests under Mono and Xvfb; ends with "N passed, N failed".
set -e
cd "$(dirname "$0")/.."
dotnet build IxlaTra.slnx -c Release -nologo -v q
runner=$(ls ${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
out=tests/IxlaTra.Tests/bin/Release/net48
log=$(mktemp)
set +e
HOME=$(mktemp -d) MONO_IOMAP=all xvfb-run -a mono "$runner" "$out/IxlaTra.Tests.dll" -noappdomain -parallel none | tee "$log"
rc=${PIPESTATUS[0]}
set -e
line=$(grep -E "Total: [0-9]+" "$log" | tail -1)
total=$(echo "$line" | sed -E 's/.*Total: ([0-9]+).*/\1/')
failed=$(echo "$line" | sed -E 's/.*Failed: ([0-9]+).*/\1/')
errors=$(echo "$line" | sed -E 's/.*Errors: ([0-9]+).*/\1/')
skipped=$(echo "$line" | sed -E 's/.*Skipped: ([0-9]+).*/\1/')
echo "$((total - failed - skipped)) passed, $((failed + errors)) failed"
exit $rc
