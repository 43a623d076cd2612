#!/usr/bin/env bash
# Builds every project (and the installed layout in dist/), then runs all tests (xunit, net48 under Mono).
# Needs MONO_IOMAP=all and a display (Xvfb) for the window tests; prints "N passed, N failed" at the end.
set -uo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build VALRETIA.sln || exit 1
log=$(mktemp)
dotnet test VALRETIA.sln --no-build -m:1 2>&1 | tee "$log"
rc=${PIPESTATUS[0]}
passed=$(grep -oE 'Passed: +[0-9]+' "$log" | awk '{s+=$2} END {print s+0}')
failed=$(grep -oE 'Failed: +[0-9]+' "$log" | awk '{s+=$2} END {print s+0}')
rm -f "$log"
echo "$passed passed, $failed failed"
[ "$rc" -eq 0 ] && [ "$failed" -eq 0 ] && [ "$passed" -gt 0 ]
