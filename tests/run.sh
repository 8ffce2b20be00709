#!/usr/bin/env bash
# Builds the program and its tests, starts the stand-ins (stubs/start-services.sh) and runs the tests on Mono under Xvfb.
set -euo pipefail
cd "$(dirname "$0")/.."
dotnet build tests/VehicleStats.Tests/VehicleStats.Tests.vbproj -c Release -nologo -v q
bash stubs/start-services.sh --reset
runner=$(ls -d ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48)/xunit.console.exe
status=0
# A display of its own: an Xvfb on the first display number that no server holds.
n=90; while [ -e /tmp/.X$n-lock ] || [ -e /tmp/.X11-unix/X$n ]; do n=$((n + 1)); done
Xvfb :$n -screen 0 1600x1000x24 -nolisten tcp > /dev/null 2>&1 &
xvfb=$!
trap 'kill $xvfb 2> /dev/null' EXIT
for i in $(seq 1 100); do [ -S /tmp/.X11-unix/X$n ] && break; sleep 0.1; done
rm -f /tmp/vehiclestats-tests.xml
DISPLAY=:$n MONO_IOMAP=all timeout 1800 mono "$runner" tests/VehicleStats.Tests/bin/Release/net48/VehicleStats.Tests.dll -noshadow -xml /tmp/vehiclestats-tests.xml || status=$?
total=$(grep -o 'total="[0-9]*"' /tmp/vehiclestats-tests.xml | head -1 | tr -dc 0-9)
failed=$(grep -o 'failed="[0-9]*"' /tmp/vehiclestats-tests.xml | head -1 | tr -dc 0-9)
echo "$((total - failed)) passed, $failed failed"
exit $status
