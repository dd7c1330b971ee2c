#!/usr/bin/env bash
# Starts CaltaRio under Mono with MONO_IOMAP=all; where no display is set it starts Xvfb first.
# Its arguments go to the program, e.g. ./start.sh /minimized
set -u
here=$(cd "$(dirname "$0")" && pwd)
exe="$here/src/bin/Debug/net48/CaltaRio.exe"
[ -f "$exe" ] || dotnet build "$here/CaltaRio.sln" -nologo -v q || exit 1
export MONO_IOMAP=all

# The browser stand-in (stubs/xdg-open) appends each booking URL to this file.
export PATH="$here/stubs:$PATH"
export CALTARIO_BROWSER_FILE="${CALTARIO_BROWSER_FILE:-$HOME/caltario-browser.txt}"

if [ -z "${DISPLAY:-}" ]; then
  n=99; while [ -e /tmp/.X$n-lock ]; do n=$((n+1)); done
  Xvfb :$n -screen 0 1280x1024x24 >/dev/null 2>&1 &
  export DISPLAY=:$n
  sleep 1
  echo "Display: $DISPLAY"
fi

exec mono "$exe" "$@"
