#!/usr/bin/env bash
# Builds the solution and runs the tests under Mono; ends with "N passed, N failed".
set -u
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
dotnet build CabineTrack.slnx -nologo -v q || { echo "0 passed, 1 failed"; exit 1; }
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
xvfb=""; [ -z "${DISPLAY:-}" ] && xvfb="xvfb-run -a -s '-screen 0 1280x900x24'"
eval $xvfb mono "$runner" tests/bin/Debug/net48/CabineTrack.Tests.dll -noshadow -parallel none "$@" | tee /tmp/cabinetrack-tests.log
total=$(grep -o 'Total: [0-9]*' /tmp/cabinetrack-tests.log | tail -1 | grep -o '[0-9]*')
bad=$(grep -o 'Errors: [0-9]*, Failed: [0-9]*' /tmp/cabinetrack-tests.log | tail -1 | grep -o '[0-9]*' | paste -sd+ | bc)
skipped=$(grep -o 'Skipped: [0-9]*' /tmp/cabinetrack-tests.log | tail -1 | grep -o '[0-9]*')
echo "$((${total:-0} - ${bad:-1} - ${skipped:-0})) passed, ${bad:-1} failed"
[ "${bad:-1}" = 0 ] && [ "${total:-0}" -gt 0 ]
