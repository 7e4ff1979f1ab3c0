#!/usr/bin/env bash
# Builds every project (All.slnx) and runs all tests under Mono, in a virtual display.
set -e
cd "$(dirname "$0")"
dotnet build All.slnx -nologo -v q
bash stubs/OracleClient/setup-db.sh ageing_test test
export MONO_IOMAP=all
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe"
xvfb-run -a mono "$runner" tests/cs/bin/Debug/net48/Tests.dll tests/vb/bin/Debug/net48/VbTests.dll
