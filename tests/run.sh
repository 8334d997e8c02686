#!/usr/bin/env bash
# Builds everything and runs the tests under Mono: starts Xvfb (when no DISPLAY is set) and the stand-in
# PostgreSQL (when none answers) first. Ends with the line "N passed, N failed".
set -uo pipefail
top=$(cd "$(dirname "$0")/.." && pwd)
export MONO_IOMAP=all
if [ -z "${DISPLAY:-}" ]; then
  Xvfb :99 -screen 0 1280x1024x24 >/dev/null 2>&1 &
  export DISPLAY=:99
fi
bash "$top/stubs/db/start.sh" || exit 1
dotnet build "$top/example/Example.vbproj" -nologo -v q || exit 1
out=$(mktemp)
dotnet test "$top/tests/CustCommon.Tests.vbproj" -nologo 2>&1 | tee "$out"
rc=${PIPESTATUS[0]}
passed=$(grep -oE 'Passed: +[0-9]+' "$out" | tail -1 | grep -oE '[0-9]+')
failed=$(grep -oE 'Failed: +[0-9]+' "$out" | tail -1 | grep -oE '[0-9]+')
echo "${passed:-0} passed, ${failed:-0} failed"
rm -f "$out"
[ "$rc" = 0 ] && [ "${passed:-0}" -gt 0 ]
