#!/bin/bash
# Writes /usr/local/bin/SqlPackage, which runs the SqlPackage stand-in (build it first: dotnet build -c Release in this folder).
set -euo pipefail
EXE="$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)/bin/Release/net48/SqlPackage.exe"
[ -f "$EXE" ] || echo "warning: $EXE is not built yet" >&2
printf '#!/bin/sh\nexec mono "%s" "$@"\n' "$EXE" > /usr/local/bin/SqlPackage
chmod 755 /usr/local/bin/SqlPackage
echo "SqlPackage -> $EXE"
