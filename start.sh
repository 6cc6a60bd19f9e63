#!/usr/bin/env bash
# Builds the program and starts it, inside Xvfb where there is no display.
set -eu
cd "$(dirname "$0")"
dotnet build 004_Lagoon/src/Lagoon.vbproj -nologo -v q -clp:ErrorsOnly
cd 004_Lagoon/src/bin/Debug/net48
if [ -n "${DISPLAY:-}" ]; then exec mono Lagoon.exe; fi
exec xvfb-run -a -s "-screen 0 1280x1024x24" mono Lagoon.exe
