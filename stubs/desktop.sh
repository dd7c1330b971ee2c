# Sourced by start.sh, test.sh and .ci/run where no display is set. Xvfb alone has neither a window
# manager nor a system tray, so besides Xvfb on a free display it starts openbox (a window can then
# be minimized) and trayer as the tray for the program's icon. It exports DISPLAY and adds the
# process ids to the array pids.
n=${1:-90}
while [ -e /tmp/.X$n-lock ]; do n=$((n+1)); done
Xvfb :$n -screen 0 1280x1024x24 >/dev/null 2>&1 & pids+=($!)
export DISPLAY=:$n
sleep 1
openbox >/dev/null 2>&1 & pids+=($!)
trayer --edge top --align right --widthtype request --height 24 >/dev/null 2>&1 & pids+=($!)
sleep 1
