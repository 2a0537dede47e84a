#!/usr/bin/env bash
# Builds the solution, lays out a test installation tree, and runs every tests/*.Tests project
# under Mono with the xunit console runner. Exits non-zero when the build or a test fails.
set -u
cd "$(dirname "$0")"
dotnet build All.slnx -nologo -v q || exit 1
export G7ROOT="$PWD/.run/test"
bash setup/setup.sh "$G7ROOT" >/dev/null || exit 1
export ODBCINI="$G7ROOT/odbc.ini" MONO_IOMAP=all
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
passed=0; failed=0; rc=0
for dll in bin/*.Tests/*.Tests.dll; do
  [ -f "$dll" ] || continue
  xml="$PWD/.run/$(basename "$dll" .dll).xml"
  # -noreset: the server does not restart when its last program leaves, refusing the next one meanwhile
  xvfb-run -a -s "-screen 0 1280x1024x24 -noreset" mono "$runner" "$dll" -noappdomain -parallel none -xml "$xml" || rc=1
  p=$(grep -o 'passed="[0-9]*"' "$xml" | head -1 | tr -dc 0-9); f=$(grep -o 'failed="[0-9]*"' "$xml" | head -1 | tr -dc 0-9)
  passed=$((passed + ${p:-0})); failed=$((failed + ${f:-0}))
done
echo "tests: $passed passed, $failed failed"
[ "$failed" -eq 0 ] && exit $rc || exit 1
