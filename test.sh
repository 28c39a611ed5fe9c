#!/usr/bin/env bash
# Builds the program, its native stand-ins and its tests, then runs the tests under Mono on an Xvfb display,
# with the CUPS PDF printer that the print test uses.
set -eu
cd "$(dirname "$0")"
dotnet build tests/tests.vbproj
bash print.sh
# the drawing program's Record starts C:\Windows\System32\SoundRecorder.exe, which Mono looks for here
install -D src/bin/Debug/net48/soundrecorder /Windows/System32/SoundRecorder.exe
MONO_IOMAP=all xvfb-run -a -s "-screen 0 1600x900x24" \
    mono ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe tests/bin/Debug/net48/tests.dll -noshadow
