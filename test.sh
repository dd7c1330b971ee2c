#!/usr/bin/env bash
# Builds everything and runs all tests, then prints the totals as "N passed, N failed".
# It sets up what the tests need: MONO_IOMAP=all, a display (where none is set, stubs/desktop.sh:
# Xvfb, openbox and trayer) and MariaDB with the sample x.isynet database (stubs/mariadb.sh);
# the tests start the other stand-ins themselves.
set -uo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all

pids=()
trap 'kill "${pids[@]}" 2>/dev/null' EXIT
[ -n "${DISPLAY:-}" ] || . stubs/desktop.sh 90

stubs/mariadb.sh || { echo "0 passed, 1 failed"; exit 1; }

# The tests save the program's settings: keep them apart from the user's.
export XDG_DATA_HOME=$(mktemp -d)

if ! dotnet build CaltaRio.sln -nologo -v q; then
  echo "0 passed, 1 failed"
  exit 1
fi
log=$(mktemp)
dotnet test tests --no-build -nologo 2>&1 | tee "$log"
failed=$(grep -oE 'Failed: +[0-9]+' "$log" | grep -oE '[0-9]+' | tail -1)
passed=$(grep -oE 'Passed: +[0-9]+' "$log" | grep -oE '[0-9]+' | tail -1)
echo "${passed:-0} passed, ${failed:-1} failed"
[ "${failed:-1}" = 0 ] && [ "${passed:-0}" -gt 0 ]
