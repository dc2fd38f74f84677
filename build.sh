#!/usr/bin/env bash
# Builds all five parts and both test projects into bin/, then runs every test under mono
# (xunit.runner.console, net48) on a virtual display.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build CAREWareTranslator.sln -nologo -v q
export MONO_IOMAP=all
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
xvfb-run -a -s "-screen 0 1280x1024x24" mono "$runner" bin/VBTests.dll bin/CSTests.dll -noshadow -parallel none
