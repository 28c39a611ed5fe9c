#!/usr/bin/env bash
# Builds the program, its native stand-ins and its tests, then runs the tests under Mono on an Xvfb display.
set -eu
cd "$(dirname "$0")"
dotnet build tests/tests.vbproj
Xvfb :77 -screen 0 1600x900x24 >/dev/null 2>&1 &
XVFB=$!
trap 'kill $XVFB' EXIT
sleep 1
bash print.sh
DISPLAY=:77 MONO_IOMAP=all mono ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe tests/bin/Debug/net48/tests.dll -noshadow
