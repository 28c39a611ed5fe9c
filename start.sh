#!/usr/bin/env bash
# Builds the program with its native stand-ins and starts it under Mono, on the Xvfb display :99 unless
# DISPLAY names one already, with openbox as its window manager. Printing goes to the CUPS PDF printer (see README).
set -eu
cd "$(dirname "$0")"
dotnet build src/earlyyearsmix.vbproj
bash print.sh || echo "no printer: printing will fail"
# the drawing program's Record starts C:\Windows\System32\SoundRecorder.exe, which Mono looks for here
install -D src/bin/Debug/net48/soundrecorder /Windows/System32/SoundRecorder.exe
if [ -z "${DISPLAY:-}" ]; then
    Xvfb :99 -screen 0 1600x900x24 >/dev/null 2>&1 &
    export DISPLAY=:99
    sleep 1
    # a window manager gives the dialogs their title bar and close box
    openbox >/dev/null 2>&1 &
fi
cd src/bin/Debug/net48
MONO_IOMAP=all exec mono earlyyearsmix.exe
