#!/usr/bin/env bash
# Builds all five parts and both test projects into bin/, then runs every test under mono
# (xunit.runner.console, net48) on a virtual display, one test assembly per process.
set -uo pipefail
cd "$(dirname "$0")"
dotnet build CAREWareTranslator.sln -nologo -v q || exit 1
export MONO_IOMAP=all
# The runner runs from bin/, so that Application.StartupPath is the program's folder, as when it runs.
cp "${NUGET_PACKAGES:-$HOME/.nuget/packages}"/xunit.runner.console/2.9.3/tools/net48/* bin/
runner=bin/xunit.console.exe
rc=0
for tests in bin/VBTests.dll bin/CSTests.dll; do
  timeout 900 xvfb-run -a -s "-screen 0 1280x1024x24" mono "$runner" "$tests" -noshadow -parallel none || rc=1
done
exit $rc
