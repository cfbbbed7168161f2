#!/usr/bin/env bash
# Builds the solution and runs all tests under mono; exits non-zero when a test fails.
set -e
cd "$(dirname "$0")"
export MONO_IOMAP=all
bash start.sh db
dotnet build SearchEngine.slnx -nologo -v q
mono ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe \
  tests/CSharp/bin/CSharp.Tests.dll tests/VB/bin/VB.Tests.dll -parallel none
