#!/bin/sh
# Builds the program and its tests, then runs the tests under Xvfb in the folder that holds the
# program's tools, as the program is started.
set -e
cd "$(dirname "$0")/DocxXRecovery.Tests"
dotnet build -nologo -v q
packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
cd bin/Debug/net48
MONO_IOMAP=all PATH="$PWD:$PATH" xvfb-run -a mono "$packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe" DocxXRecovery.Tests.dll -parallel none
