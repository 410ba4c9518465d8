#!/usr/bin/env bash
# Builds the three parts and runs every part's tests under Mono (inside Xvfb where a form is touched).
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all LANG=${LANG:-en_US.UTF-8}
runner="$HOME/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
status=0
for part in 001_INI 002_RenraRia 003_RenraRia; do
  [ -f "$part/tests/Tests.vbproj" ] || continue
  dotnet build "$part/tests/Tests.vbproj" -nologo -v q -clp:NoSummary
done
for part in 001_INI 002_RenraRia 003_RenraRia; do
  [ -f "$part/tests/Tests.vbproj" ] || continue
  dll=$(ls "$part"/tests/bin/Debug/net48/*.Tests.dll | head -n 1)
  echo "== $part: $dll"
  xvfb-run -a mono "$runner" "$dll" -parallel none || status=1
done
exit $status
