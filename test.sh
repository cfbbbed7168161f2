#!/usr/bin/env bash
# Builds the solution and runs all tests under mono; exits non-zero when a test fails.
set -e
cd "$(dirname "$0")"
export MONO_IOMAP=all
bash start.sh site
dotnet build SearchEngine.slnx -nologo -v q | grep -E " error |rror\(s\)" || true
mono ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe \
  tests/CSharp/bin/CSharp.Tests.dll tests/VB/bin/VB.Tests.dll -parallel none
