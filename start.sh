#!/usr/bin/env bash
# Starts CaltaRio under Mono with MONO_IOMAP=all, with its stand-ins: MariaDB with the sample x.isynet
# database, the SQL Server stand-in on port $CALTARIO_ISYNET_PORT (14330) and the booking service
# stand-in on port $CALTARIO_BOOKING_PORT (18080), which WebServiceBaseUrl in the exe.config is pointed
# at. Where no display is set it starts one (stubs/desktop.sh: Xvfb, openbox and trayer as
# the tray). Its arguments go to the program, e.g. ./start.sh /minimized
set -u
here=$(cd "$(dirname "$0")" && pwd)
exe="$here/src/bin/Debug/net48/CaltaRio.exe"
isynet="$here/stubs/IsynetServer/bin/Debug/net10.0/IsynetServer.dll"
booking="$here/stubs/BookingService/bin/Debug/net10.0/BookingService.dll"
if ! [ -f "$exe" ] || ! [ -f "$isynet" ] || ! [ -f "$booking" ]; then
  dotnet build "$here/CaltaRio.sln" -nologo -v q || exit 1
fi
export MONO_IOMAP=all

pids=()
trap 'kill "${pids[@]}" 2>/dev/null' EXIT
if [ -z "${DISPLAY:-}" ]; then
  . "$here/stubs/desktop.sh" 99
  echo "Display: $DISPLAY"
fi

# The browser stand-in (stubs/xdg-open) appends each booking URL to this file.
export PATH="$here/stubs:$PATH"
export CALTARIO_BROWSER_FILE="${CALTARIO_BROWSER_FILE:-$HOME/caltario-browser.txt}"
# The default log folder goes under %USERPROFILE%, as on Windows.
export USERPROFILE="${USERPROFILE:-$HOME}"

"$here/stubs/mariadb.sh" || exit 1
dotnet "$isynet" "${CALTARIO_ISYNET_PORT:-14330}" & pids+=($!)
port=${CALTARIO_BOOKING_PORT:-18080}
# The booking stand-in's bookings; a line appended while it runs is delivered with the next poll.
export CALTARIO_BOOKINGS_FILE="${CALTARIO_BOOKINGS_FILE:-$HOME/caltario-bookings.tsv}"
[ -f "$CALTARIO_BOOKINGS_FILE" ] || cp "$here/stubs/bookings.tsv" "$CALTARIO_BOOKINGS_FILE"
dotnet "$booking" "$port" "$here/stubs/booking-accounts.tsv" "$CALTARIO_BOOKINGS_FILE" & pids+=($!)
sed -i "/name=\"WebServiceBaseUrl\"/,/<\/setting>/ s#<value>.*</value>#<value>http://127.0.0.1:$port/</value>#" "$exe.config"

mono "$exe" "$@"
