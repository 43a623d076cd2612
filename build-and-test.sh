#!/usr/bin/env bash
# Builds every project (and the installed layout in dist/), then runs all tests (xunit, net48 under Mono).
# Window tests need a display: without DISPLAY it starts Xvfb on :77; a test run that hangs is stopped after
# 5 minutes. Prints "N passed, N failed" at the end.
set -uo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
if [ -z "${DISPLAY:-}" ] && command -v Xvfb >/dev/null; then
  Xvfb :77 -screen 0 1280x1024x24 >/dev/null 2>&1 &
  trap "kill $! 2>/dev/null" EXIT
  export DISPLAY=:77
  sleep 2
fi
dotnet build VALRETIA.sln || exit 1
log=$(mktemp)
dotnet test VALRETIA.sln --no-build -m:1 --blame-hang-timeout 5m --blame-hang-dump-type none 2>&1 | tee "$log"
rc=${PIPESTATUS[0]}
passed=$(grep -oE 'Passed: +[0-9]+' "$log" | awk '{s+=$2} END {print s+0}')
failed=$(grep -oE 'Failed: +[0-9]+' "$log" | awk '{s+=$2} END {print s+0}')
rm -f "$log"
echo "$passed passed, $failed failed"
[ "$rc" -eq 0 ] && [ "$failed" -eq 0 ] && [ "$passed" -gt 0 ]
