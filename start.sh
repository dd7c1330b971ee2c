#!/usr/bin/env bash
# Starts CaltaRio under Mono with MONO_IOMAP=all, with its stand-ins: MariaDB with the sample x.isynet
# database and the SQL Server stand-in on port $CALTARIO_ISYNET_PORT (14330). Where no display is set it
# starts Xvfb first. Its arguments go to the program, e.g. ./start.sh /minimized
set -u
here=$(cd "$(dirname "$0")" && pwd)
exe="$here/src/bin/Debug/net48/CaltaRio.exe"
isynet="$here/stubs/IsynetServer/bin/Debug/net10.0/IsynetServer.dll"
if ! [ -f "$exe" ] || ! [ -f "$isynet" ]; then
  dotnet build "$here/CaltaRio.sln" -nologo -v q || exit 1
fi
export MONO_IOMAP=all

pids=()
trap 'kill "${pids[@]}" 2>/dev/null' EXIT
if [ -z "${DISPLAY:-}" ]; then
  n=99; while [ -e /tmp/.X$n-lock ]; do n=$((n+1)); done
  Xvfb :$n -screen 0 1280x1024x24 >/dev/null 2>&1 & pids+=($!)
  export DISPLAY=:$n
  sleep 1
  echo "Display: $DISPLAY"
fi

# The browser stand-in (stubs/xdg-open) appends each booking URL to this file.
export PATH="$here/stubs:$PATH"
export CALTARIO_BROWSER_FILE="${CALTARIO_BROWSER_FILE:-$HOME/caltario-browser.txt}"

"$here/stubs/mariadb.sh" || exit 1
dotnet "$isynet" "${CALTARIO_ISYNET_PORT:-14330}" & pids+=($!)

mono "$exe" "$@"
