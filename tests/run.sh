#!/usr/bin/env bash
# Builds everything (SmartTools.sln) and runs all test assemblies with xunit's console runner under
# mono, in a virtual X display. Exit status: non-zero on a build error or a failed test.
set -euo pipefail
cd "$(dirname "$0")/.."
dotnet build SmartTools.sln -nologo -v q
runner=~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe
export MONO_IOMAP=all
status=0
xvfb-run -a -s "-screen 0 1024x768x24 +bs" mono "$runner" tests/*/bin/Debug/net48/*.Tests.dll -noshadow -parallel none \
  | tee /tmp/smarttools-tests.log || status=$?
awk '/Total: *[0-9]+/ { gsub(",", ""); for (i = 1; i <= NF; i++) { if ($i == "Total:") t += $(i+1); if ($i == "Failed:" || $i == "Errors:") f += $(i+1) } }
     END { print t - f " passed, " f " failed" }' /tmp/smarttools-tests.log
exit $status
