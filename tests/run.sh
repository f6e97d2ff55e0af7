#!/bin/bash
# Builds the program, its stand-ins and the tests, then runs the tests under Mono with a display
# (Xvfb), the pseudo-terminal shim, and CUPS with the PDF printer. Prints xunit's summary and
# ends with the line "N passed, N failed".
cd "$(dirname "$0")/.." || exit 1
source stubs/environment.sh || exit 1
dotnet build MED_Datalogger.slnx -v quiet -nologo 2>&1 | grep -E " error |rror\(s\)"
[ "${PIPESTATUS[0]}" -eq 0 ] || { echo "0 passed, 1 failed"; exit 1; }
runner=$(find "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3" -name xunit.console.exe -path "*net48*" | head -n 1)
timeout 1800 mono "$runner" tests/bin/Debug/net48/Tests.dll -parallel none -appdomains denied "$@" > /tmp/medlog-tests.log 2>&1
# xunit's own lines are indented; the program's console output and stack frames are left out.
grep -E "^  |^===" /tmp/medlog-tests.log | grep -vE "^\s+at "
summary=$(grep -E "Total: [0-9]+" /tmp/medlog-tests.log | tail -n 1)
total=$(sed -E 's/.*Total: ([0-9]+).*/\1/' <<<"$summary")
failed=$(sed -E 's/.*Errors: ([0-9]+), Failed: ([0-9]+).*/\1 + \2/' <<<"$summary")
failed=$(( ${failed:-1} ))
echo "$(( ${total:-0} - failed )) passed, $failed failed"
[ -n "$summary" ] && [ "$failed" -eq 0 ]
