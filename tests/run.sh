#!/bin/bash
# Builds the program, the stand-in service and the tests, then runs the tests under Mono.
# The runner is copied beside the tests so that Application.StartupPath, the program's startup
# folder, is the test output folder. Extra arguments go to the xunit console runner
# (e.g. -class PmsPatch.Tests.DateRangePolicyTests).
set -e
here="$(cd "$(dirname "$0")/.." && pwd)"
cd "$here"
dotnet build tests/PmsPatch.Tests.vbproj -nologo -v q
dotnet build stubs/Service/PmsStubService.vbproj -nologo -v q
out=tests/bin/Debug/net48
cp ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/* "$out"/
export MONO_IOMAP=all LANG=en_GB.UTF-8
cd "$out"
set +e
xvfb-run -a mono xunit.console.exe PmsPatch.Tests.dll -parallel none -noshadow "$@" 2>&1 | tee xunit.log
rc=${PIPESTATUS[0]}
# The closing line in the plain form: N passed, N failed.
grep -o 'Total: [0-9]*, Errors: [0-9]*, Failed: [0-9]*, Skipped: [0-9]*' xunit.log | tail -1 |
    awk -F'[:,] *' '{print "tests: " $2-$4-$6-$8 " passed, " $4+$6 " failed, " $8 " skipped"}'
exit $rc
