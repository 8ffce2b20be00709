#!/usr/bin/env bash
# Builds the program and its tests, starts the stand-ins (stubs/start-services.sh) and runs the tests on Mono.
set -euo pipefail
cd "$(dirname "$0")/.."
dotnet build tests/VehicleStats.Tests/VehicleStats.Tests.vbproj -c Release -nologo -v q
bash stubs/start-services.sh --reset
runner=$(ls -d ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48)/xunit.console.exe
status=0
rm -f /tmp/vehiclestats-tests.xml
MONO_IOMAP=all timeout 1800 xvfb-run -a mono "$runner" tests/VehicleStats.Tests/bin/Release/net48/VehicleStats.Tests.dll -noshadow -xml /tmp/vehiclestats-tests.xml || status=$?
total=$(grep -o 'total="[0-9]*"' /tmp/vehiclestats-tests.xml | head -1 | tr -dc 0-9)
failed=$(grep -o 'failed="[0-9]*"' /tmp/vehiclestats-tests.xml | head -1 | tr -dc 0-9)
echo "$((total - failed)) passed, $failed failed"
exit $status
