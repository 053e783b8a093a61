#!/usr/bin/env bash
# Builds every project and runs the tests (xunit under Mono).
set -euo pipefail
cd "$(dirname "$0")/.."
export MONO_IOMAP=all MONO_URI_DOTNETRELATIVEORABSOLUTE=true
dotnet build Excise.sln -nologo -v q
log=$(mktemp)
for attempt in 1 2; do
  status=0
  dotnet test Excise.sln --no-build -nologo 2>&1 | tee "$log" || status=$?
  # Mono's test host now and then crashes on its own, with no test failing: such a run is made once more.
  grep -q 'Test host process crashed' "$log" || break
done
# One closing line over all test projects.
sed -n 's/.*Failed: *\([0-9]*\), Passed: *\([0-9]*\),.*/\1 \2/p' "$log" |
  awk '{f+=$1; p+=$2} END {printf "%d passed, %d failed\n", p, f}'
rm -f "$log"
exit $status
