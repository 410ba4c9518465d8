#!/usr/bin/env bash
# Builds the three parts and runs every part's tests under Mono (inside Xvfb, since some tests touch forms).
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all LANG=en_US.UTF-8  # a named culture, as the start commands give it (the main window reads its language from it)
runner="$HOME/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
parts=()
for part in 001_INI 002_RenraRia 003_RenraRia; do
  [ -f "$part/tests/Tests.vbproj" ] && parts+=("$part")
done
for part in "${parts[@]}"; do
  dotnet build "$part/tests/Tests.vbproj" -nologo -v q -clp:NoSummary
done
status=0 passed=0 failed=0
log=$(mktemp)
for part in "${parts[@]}"; do
  dll=$(ls "$part"/tests/bin/Debug/net48/*.Tests.dll | head -n 1)
  echo "== $part: $dll"
  xvfb-run -a mono "$runner" "$dll" -parallel none 2>&1 | tee "$log" || status=1
  line=$(grep -E "Total: [0-9]+" "$log" | tail -n 1 || true)
  [ -n "$line" ] || status=1
  total=$(sed -E 's/.*Total: ([0-9]+).*/\1/' <<<"$line"); errs=$(sed -E 's/.*Errors: ([0-9]+).*/\1/' <<<"$line"); fail=$(sed -E 's/.*Failed: ([0-9]+).*/\1/' <<<"$line"); skip=$(sed -E 's/.*Skipped: ([0-9]+).*/\1/' <<<"$line")
  passed=$((passed + total - fail - skip)); failed=$((failed + fail + errs))
done
rm -f "$log"
[ "$failed" -eq 0 ] || status=1
echo "$passed passed, $failed failed"
exit $status
