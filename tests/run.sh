#!/usr/bin/env bash
# Builds the program and its tests, then runs the xunit tests under Mono (and Xvfb, for the forms).
set -e
cd "$(dirname "$0")/.."
dotnet build tests/Tests.vbproj -nologo -v q
export MONO_IOMAP=all LANG=it_IT.UTF-8
RUNNER=$(ls "${NUGET_PACKAGES:-$HOME/.nuget/packages}"/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
xvfb-run -a mono "$RUNNER" tests/bin/Debug/net48/Tests.dll -parallel none "$@"
