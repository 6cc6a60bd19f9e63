#!/usr/bin/env bash
# Installs what is missing, starts the SQL Server stand-in (stubs/standin.sh), builds every part
# and runs every test under Mono inside Xvfb.
# Prints the closing line "N passed, N failed".
set -eu
cd "$(dirname "$0")"
need=""
for p in mono-complete xvfb xdg-utils; do
  dpkg -s "$p" >/dev/null 2>&1 || need="$need $p"
done
if [ -n "$need" ]; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $need >/dev/null
fi
bash stubs/standin.sh
set -a
. stubs/standin.env
set +a
dotnet build Backend.slnx -nologo -v q -clp:ErrorsOnly
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
result=$(mktemp)
set +e
xvfb-run -a -s "-screen 0 1280x1024x24" mono "$runner" tests/bin/Debug/net48/Backend.Tests.dll \
  -parallel none -noshadow -xml "$result"
code=$?
set -e
passed=$(grep -o 'passed="[0-9]*"' "$result" | head -1 | tr -dc 0-9)
failed=$(grep -o 'failed="[0-9]*"' "$result" | head -1 | tr -dc 0-9)
echo "${passed:-0} passed, ${failed:-0} failed"
exit $code
