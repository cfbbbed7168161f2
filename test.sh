#!/usr/bin/env bash
# Builds the solution and runs all tests under mono; exits non-zero when a test fails.
set -e
cd "$(dirname "$0")"
export MONO_IOMAP=all
bash start.sh site
dotnet build SearchEngine.slnx -nologo -v q | grep -E " error |rror\(s\)" || true
# Each test assembly runs under a copy of xunit's console runner beside it, with no test AppDomain (Mono can hang
# unloading one whose Timer thread it aborts, mono/mono#15418); the runner's config is then the tests' App.config.
failed=0
for t in CSharp VB; do
  cp ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/* tests/$t/bin/
  cp tests/$t/App.config tests/$t/bin/xunit.console.exe.config
  (cd tests/$t/bin && mono xunit.console.exe $t.Tests.dll -noappdomain -parallel none) || failed=1
done
exit $failed
