#!/usr/bin/env bash
# Starts on this machine the stand-ins that the program and its tests need (README, "Stand-ins"), each only if
# its port is free, and installs the database. --reset starts from an empty database.
set -euo pipefail
cd "$(dirname "$0")/.."
mkdir -p /tmp/VehicleStats
listening() { (echo > "/dev/tcp/127.0.0.1/$1") 2>/dev/null; }
wait_for() { for i in $(seq 1 60); do listening "$1" && return 0; sleep 1; done; echo "port $1 did not open" >&2; return 1; }
for p in SqlServerStandIn WebTaoStandIn LocalServicesStandIn SqlPackage; do dotnet build "stubs/$p" -c Release -nologo -v q > /dev/null; done
dotnet build tools/InstallDatabase -c Release -nologo -v q > /dev/null
if [ "${1:-}" = "--reset" ] && listening 1433; then pkill -f SqlServerStandIn.dll || true; sleep 1; fi
bash stubs/SqlServerStandIn/setup-postgres.sh ${1:-} > /dev/null
if ! listening 1433; then
  nohup dotnet stubs/SqlServerStandIn/bin/Release/net10.0/SqlServerStandIn.dll --port 1433 \
    --pg "Host=127.0.0.1;Port=5432;Username=vehiclestats;Password=vehiclestats;Database=vehiclestats" \
    --database VehicleStats --user vehiclestats --password vehiclestats ${VEHICLESTATS_ALLOW_LIST:+--allow-list "$VEHICLESTATS_ALLOW_LIST"} \
    > /tmp/VehicleStats/sqlserver.log 2>&1 &
  wait_for 1433
fi
mono tools/InstallDatabase/bin/Release/net48/InstallDatabase.exe src/SQL/VehicleStats.sql
listening 16004 || { nohup dotnet stubs/WebTaoStandIn/bin/Release/net10.0/WebTaoStandIn.dll --port 16004 > /tmp/VehicleStats/webtao.log 2>&1 & wait_for 16004; }
listening 8088 || { nohup dotnet stubs/LocalServicesStandIn/bin/Release/net10.0/LocalServicesStandIn.dll --port 8088 \
  --key local-function-key --allow-list "${VEHICLESTATS_ALLOW_LIST:-/tmp/VehicleStats/allow-list.txt}" > /tmp/VehicleStats/services.log 2>&1 & wait_for 8088; }
bash stubs/sftp/setup-sftp.sh > /dev/null
bash stubs/SqlPackage/install.sh > /dev/null
