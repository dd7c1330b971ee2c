#!/usr/bin/env bash
# Builds everything and runs all tests, then prints the totals as "N passed, N failed".
# It sets up what the tests need: MONO_IOMAP=all, a display (Xvfb where none is set) and MariaDB with the
# sample x.isynet database (stubs/mariadb.sh); the tests start the other stand-ins themselves.
set -uo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all

pids=()
trap 'kill "${pids[@]}" 2>/dev/null' EXIT
if [ -z "${DISPLAY:-}" ]; then
  n=90; while [ -e /tmp/.X$n-lock ]; do n=$((n+1)); done
  Xvfb :$n -screen 0 1280x1024x24 >/dev/null 2>&1 & pids+=($!)
  export DISPLAY=:$n
  sleep 1
fi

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
