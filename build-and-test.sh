#!/usr/bin/env bash
# Builds all three parts, the stand-ins and the tests, then runs each test assembly with the
# xunit console runner under Mono and Xvfb, from bin/ (the program's folder).
set -euo pipefail
cd "$(dirname "$0")"
dotnet build RenraRix.slnx -c Release -nologo -v q
cp ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.* bin/
cd bin
status=0
for tests in ZenvitorNetUpdate.Tests LorviVio.Tests RenraRix.Tests; do
  xvfb-run -a mono xunit.console.exe "$tests.dll" -noshadow -noappdomain || status=1
done
exit $status
