#!/bin/bash
# Builds every project, puts the example plug-in into rdmgr's plugins folder and runs the tests
# under Mono on a virtual display. The last line reads "N passed, N failed".
set -eo pipefail
cd "$(dirname "$0")"

dotnet build rdmgr.slnx -c Release
mkdir -p rdmgr/src/bin/Release/net48/plugins
cp Plugin/example/bin/Release/net48/ExamplePlugin.dll rdmgr/src/bin/Release/net48/plugins/

PACKAGES=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: *//')
RUNNER="$PACKAGES/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
LOG=$(mktemp)
set +e
MONO_IOMAP=all xvfb-run -a mono "$RUNNER" rdmgr/tests/bin/Release/net48/rdmgr.Tests.dll -parallel none -noshadow 2>&1 | tee "$LOG"
rc=${PIPESTATUS[0]}
set -e
SUMMARY=$(grep -Eo 'Total: [0-9]+, Errors: [0-9]+, Failed: [0-9]+, Skipped: [0-9]+' "$LOG" | tail -1 || true)
rm -f "$LOG"
if [ -z "$SUMMARY" ]; then
    echo "0 passed, 1 failed"
    exit 1
fi
echo "$SUMMARY" | awk -F'[^0-9]+' '{ print $2 - $3 - $4 - $5 " passed, " $3 + $4 " failed" }'
exit $rc
