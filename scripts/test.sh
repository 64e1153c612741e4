#!/usr/bin/env bash
# Builds everything and runs the tests (xunit under Mono, with the stand-ins); prints "N passed, N failed".
source "$(dirname "$0")/env.sh"
runner=$(ls ${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
mono "$runner" tests/ZendaRia.Tests/bin/Debug/net48/ZendaRia.Tests.dll -parallel none -noshadow -xml out/tests.xml "$@"
rc=$?
sed -n 's/.*<assembly [^>]*total="\([0-9]*\)" passed="\([0-9]*\)" failed="\([0-9]*\)".*/\2 passed, \3 failed/p' out/tests.xml
exit $rc
