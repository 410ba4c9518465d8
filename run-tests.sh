#!/usr/bin/env bash
# Builds the three parts and runs every part's tests under Mono (inside Xvfb, since some tests touch forms).
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all LANG=en_US.UTF-8  # a named culture, as the start commands give it (the main window reads its language from it)
# Mono plays a system sound (message boxes) on a pool thread; with no sound card its player never ends and keeps a
# core busy, so here ALSA's default device is its null device.
alsa=$(mktemp); printf 'pcm.!default { type null }\n' >"$alsa"; export ALSA_CONFIG_PATH="$alsa"
runner="$HOME/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
# Each part's tests start from fresh settings, as a new user's first start: a new folder is their HOME and
# XDG_CONFIG_HOME (where Mono keeps application data). The print queue (cups-pdf) writes a user's jobs into PDF/ of the
# home that the system knows, so the fresh home's PDF leads there.
pdf="$(getent passwd "$(id -un)" | cut -d: -f6)/PDF"
mkdir -p "$pdf"
parts=()
for part in 001_INI 002_RenraRia 003_RenraRia; do
  [ -f "$part/tests/Tests.vbproj" ] && parts+=("$part")
done
for part in "${parts[@]}"; do
  dotnet build "$part/tests/Tests.vbproj" -nologo -v q -clp:NoSummary
done
status=0 passed=0 failed=0
for part in "${parts[@]}"; do
  log=$(mktemp)
  dll=$(ls "$part"/tests/bin/Debug/net48/*.Tests.dll | head -n 1)
  echo "== $part: $dll"
  home=$(mktemp -d); ln -s "$pdf" "$home/PDF"
  HOME="$home" XDG_CONFIG_HOME="$home/.config" setsid -w xvfb-run -a mono "$runner" "$dll" -parallel none -diagnostics >"$log" 2>&1 &
  pid=$!
  tail -n +1 -f --pid=$pid "$log" &
  # After "Finished:" the runner unloads the tests' app domain, which waits for every thread the program left there;
  # should that not end, the threads are printed and the run is ended. Where it ends or breaks off there, the results
  # printed before stand.
  finished=""
  while kill -0 $pid 2>/dev/null; do
    if [ -z "$finished" ] && grep -q "^  Finished: " "$log"; then finished=$SECONDS; fi
    if [ -n "$finished" ] && [ $((SECONDS - finished)) -gt 120 ]; then
      echo "== the runner did not end 120 s after the tests finished; its threads:"
      pkill -QUIT -f "^mono $runner" || true; sleep 3; kill -KILL -- -$pid 2>/dev/null || true
      break
    fi
    sleep 1
  done
  rc=0; wait $pid || rc=$?
  wait
  line=$(grep -E "Total: [0-9]+" "$log" | tail -n 1 || true)
  if [ -n "$line" ]; then
    [ "$rc" -eq 0 ] || status=1
    total=$(sed -E 's/.*Total: ([0-9]+).*/\1/' <<<"$line"); errs=$(sed -E 's/.*Errors: ([0-9]+).*/\1/' <<<"$line"); fail=$(sed -E 's/.*Failed: ([0-9]+).*/\1/' <<<"$line"); skip=$(sed -E 's/.*Skipped: ([0-9]+).*/\1/' <<<"$line")
  elif grep -q "^  Finished: " "$log"; then
    total=$(sed -nE 's/.*Discovered: .*found ([0-9]+) test case.*/\1/p' "$log" | tail -n 1); errs=0
    fail=$(grep -c "\[FAIL\]$" "$log" || true); skip=$(grep -c "\[SKIP\]$" "$log" || true)
  else
    status=1 total=0 errs=0 fail=0 skip=0
  fi
  rm -rf "$log" "$home"
  passed=$((passed + total - fail - skip)); failed=$((failed + fail + errs))
done
rm -f "$alsa"
[ "$failed" -eq 0 ] || status=1
echo "$passed passed, $failed failed"
exit $status
