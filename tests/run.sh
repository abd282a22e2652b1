#!/usr/bin/env bash
# Builds KSP and its tests, then runs every test under Mono on a virtual X display with a window
# manager (forms are activated, minimized and maximized as on a desktop), in the Japanese culture.
set -euo pipefail
cd "$(dirname "$0")/.."
dotnet build tests/KSP.Tests.vbproj -nologo -v q
cd tests/bin/Debug/net48
export MONO_IOMAP=all LANG=ja_JP.UTF-8
xunit="$HOME/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe"
timeout 1200 xvfb-run -a bash -c 'openbox >/dev/null 2>&1 & wm=$!; sleep 1
  rc=0; mono "$0" KSP.Tests.dll -noshadow -noappdomain "$@" || rc=$?
  kill $wm; exit $rc' "$xunit" "$@"
