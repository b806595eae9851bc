#!/bin/bash
# Builds both programs and the tests, then runs the tests under mono.
set -e
cd "$(dirname "$0")/.."
dotnet build -nologo -v q
packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
mono "$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
  tests/bin/Debug/net48/SDM6000Tests.dll -parallel none
