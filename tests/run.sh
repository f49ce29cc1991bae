#!/usr/bin/env bash
# Builds the suite and runs every test under Mono in Xvfb, each part's tests in a runner process of
# their own (the programs' forms are process-wide singletons). Usage: tests/run.sh [NNN]  (one part only)
set -e
cd "$(dirname "$0")/.."
# One X server for the whole run: without a display, the script runs itself again inside a single xvfb-run.
[ -z "$DISPLAY" ] && exec xvfb-run -a -s "-screen 0 1280x1024x24" "$PWD/tests/run.sh" "$@"
export MONO_IOMAP=all
dotnet build Suite.slnx -nologo -v q
dotnet build tests/Tests.vbproj -nologo -v q
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
set +e
: > tests/last-run.log
passed=0; failed=0; rc=0
for props in tests/${1:-*}.props; do
  part=$(basename "$props" .props)
  classes=$(sed -nE 's/^Public (NotInheritable )?Class ([A-Za-z0-9_]+).*/-class Tests.\2/p' tests/${part}_*.vb)
  mono "$runner" tests/bin/all/Tests.dll -noappdomain -parallel none $classes > tests/part.log 2>&1
  r=$?
  cat tests/part.log | tee -a tests/last-run.log
  s=$(grep -oE "Total: [0-9]+, Errors: [0-9]+, Failed: [0-9]+, Skipped: [0-9]+" tests/part.log | tail -1)
  if [ -z "$s" ]; then echo "part $part: the runner ended without a summary (exit $r)"; failed=$((failed + 1)); rc=1; continue; fi
  read -r t e f k <<<"$(grep -oE "[0-9]+" <<<"$s" | tr '\n' ' ')"
  passed=$((passed + t - f - k)); failed=$((failed + f + e))
  # Judged by the summary: Mono may still crash while finalising forms after it (exit 1 or 255).
  [ $((f + e)) -ne 0 ] && rc=1
done
rm -f tests/part.log
echo "$passed passed, $failed failed"
exit $rc
