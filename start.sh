#!/usr/bin/env bash
# Starts the SQL Server stand-in (stubs/standin.sh), builds the program and starts it, inside
# Xvfb where there is no display.
set -eu
cd "$(dirname "$0")"
for p in mono-complete xvfb xdg-utils; do
  dpkg -s "$p" >/dev/null 2>&1 || { apt-get update -qq; DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mono-complete xvfb xdg-utils >/dev/null; break; }
done
bash stubs/standin.sh
set -a
. stubs/standin.env
set +a
dotnet build Lagoon/Lagoon.vbproj -nologo -v q -clp:ErrorsOnly
cd Lagoon/bin/Debug/net48
if [ -n "${DISPLAY:-}" ]; then exec mono Lagoon.exe; fi
exec xvfb-run -a -s "-screen 0 1280x1024x24" mono Lagoon.exe
