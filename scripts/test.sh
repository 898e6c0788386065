#!/usr/bin/env bash
# Builds everything and runs every test on a clean checkout; ends with a line "N passed, N failed".
set -euo pipefail
cd "$(dirname "$0")/.."
scripts/install.sh
scripts/db.sh start
scripts/db.sh schema
dotnet build RecorrenteService.sln -c Release -nologo -v q
RUNNER="$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe"
set +e
mono "$RUNNER" tests/RecorrenteService.Tests/bin/Release/net48/RecorrenteService.Tests.dll -parallel none -noshadow "$@" | tee .db/test.log
status=${PIPESTATUS[0]}
set -e
summary=$(grep -E "Total: [0-9]+" .db/test.log | tail -1)
total=$(sed -E 's/.*Total: ([0-9]+).*/\1/' <<<"$summary")
failed=$(sed -E 's/.*Failed: ([0-9]+).*/\1/' <<<"$summary")
errors=$(sed -E 's/.*Errors: ([0-9]+).*/\1/' <<<"$summary")
skipped=$(sed -E 's/.*Skipped: ([0-9]+).*/\1/' <<<"$summary")
echo "$((total - failed - skipped)) passed, $((failed + errors)) failed"
exit "$status"
