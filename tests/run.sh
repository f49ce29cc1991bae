#!/usr/bin/env bash
# Builds the suite and runs every test under Mono in Xvfb. Usage: tests/run.sh [NNN]  (NNN: one part's tests only)
set -e
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
only="${1:-}"
dotnet build Suite.slnx -nologo -v q
dotnet build tests/Tests.vbproj -nologo -v q -p:Only="$only"
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
set +e
xvfb-run -a mono "$runner" "tests/bin/${only}all/Tests.dll" -noappdomain -parallel none | tee tests/last-run.log
rc=${PIPESTATUS[0]}
summary=$(grep -E "^=== TEST EXECUTION SUMMARY ===" -A5 tests/last-run.log | grep -oE "Total: [0-9]+, Errors: [0-9]+, Failed: [0-9]+, Skipped: [0-9]+")
total=$(sed -E 's/Total: ([0-9]+).*/\1/' <<<"$summary"); failed=$(sed -E 's/.*Failed: ([0-9]+).*/\1/' <<<"$summary")
errors=$(sed -E 's/.*Errors: ([0-9]+).*/\1/' <<<"$summary"); skipped=$(sed -E 's/.*Skipped: ([0-9]+).*/\1/' <<<"$summary")
echo "${total:-0} - ${failed:-0} - ${skipped:-0}" >/dev/null
echo "$(( ${total:-0} - ${failed:-0} - ${skipped:-0} )) passed, $(( ${failed:-0} + ${errors:-0} )) failed"
exit $rc
