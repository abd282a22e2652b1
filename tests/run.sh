#!/usr/bin/env bash
# Builds KSP and its tests, then runs every test under Mono on a virtual X display.
set -euo pipefail
cd "$(dirname "$0")/.."
dotnet build tests/KSP.Tests.vbproj -nologo -v q
cd tests/bin/Debug/net48
export MONO_IOMAP=all
timeout 1200 xvfb-run -a mono "$HOME/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe" KSP.Tests.dll -noshadow -noappdomain "$@"
