#!/usr/bin/env bash
# Builds all three parts, the stand-ins and the tests, then runs each test assembly with the
# xunit console runner under Mono and Xvfb, from bin/ (the program's folder).
set -euo pipefail
cd "$(dirname "$0")"
dotnet build RenraRix.slnx -c Release -nologo -v q
packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
cp "$packages"/xunit.runner.console/2.9.3/tools/net48/xunit.* bin/
cd bin
status=0
: > ../run-tests.log
# The update tests run with a space in the temporary folder's path, as a user name can put there.
spaced="${TMPDIR:-/tmp}/update tests"
mkdir -p "$spaced"
for tests in ZenvitorNetUpdate.Tests LorviVio.Tests RenraRix.Tests; do
  temp="${TMPDIR:-/tmp}"; [ "$tests" = ZenvitorNetUpdate.Tests ] && temp="$spaced"
  xvfb-run -a env TMPDIR="$temp" mono xunit.console.exe "$tests.dll" -noshadow -noappdomain 2>&1 | tee -a ../run-tests.log || status=1
done
# One closing line for all three: the runner's totals added up.
grep -E '^ +[A-Za-z.]+Tests +Total:' ../run-tests.log | tr -d ',' | awk '{t+=$3; f+=$7+$5} END {printf "%d passed, %d failed\n", t-f, f; exit (t == 0 || f > 0)}' || status=1
exit $status
