#!/bin/bash
# Builds everything and runs the xunit tests under Mono and Xvfb; ends with "N passed, N failed".
# Each test class runs in a process of its own: Mono's WinForms has crashed natively (SIGSEGV) when
# one process ran every class's forms one after another, never when a class ran alone.
set -e
cd "$(dirname "$0")/.."
dotnet build IxlaTra.slnx -c Release -nologo -v q
runner=$(ls ${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
out=tests/IxlaTra.Tests/bin/Release/net48
passed=0; failed=0; rc=0
for file in tests/IxlaTra.Tests/*Tests.vb; do
  class=IxlaTra.Tests.$(basename "$file" .vb)
  log=$(mktemp)
  # A fresh HOME; its .mono/config lets Mono's SerialPort open the instrument's pseudo-terminal.
  home=$(mktemp -d); mkdir -p "$home/.mono"; cp stubs/Instrument/mono-pty.config "$home/.mono/config"
  for try in 1 2; do
    # A second try only when the class never reached its X server.
    HOME="$home" MONO_IOMAP=all xvfb-run -a mono "$runner" "$out/IxlaTra.Tests.dll" -noappdomain -parallel none -class "$class" > "$log" 2>&1 && break
    grep -q "Could not open display" "$log" || { rc=1; break; }
    [ $try = 2 ] && rc=1
  done
  grep -vE "xUnit.net Console Runner|Discover|Starting:|Finished:|TEST EXECUTION|Total:|X locale|^\s*$" "$log" || true
  line=$(grep -E "Total: [0-9]+" "$log" | tail -1)
  if [ -z "$line" ]; then echo "$class: the runner ended without a summary"; failed=$((failed + 1)); rc=1; continue; fi
  total=$(echo "$line" | sed -E 's/.*Total: ([0-9]+).*/\1/')
  fails=$(echo "$line" | sed -E 's/.*Failed: ([0-9]+).*/\1/')
  errors=$(echo "$line" | sed -E 's/.*Errors: ([0-9]+).*/\1/')
  skipped=$(echo "$line" | sed -E 's/.*Skipped: ([0-9]+).*/\1/')
  passed=$((passed + total - fails - skipped)); failed=$((failed + fails + errors))
done
echo "$passed passed, $failed failed"
exit $rc
