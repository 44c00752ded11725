#!/bin/sh
# Runs a command with a display: the current one, or else a new Xvfb with a small window manager
# (matchbox), so that Windows Forms windows get the focus and their Activated events as on a desktop.
if [ -n "$DISPLAY" ] && [ -z "$WITH_DISPLAY_WM" ]; then exec "$@"; fi
if [ -z "$WITH_DISPLAY_WM" ]; then WITH_DISPLAY_WM=1 exec xvfb-run -a -s "-screen 0 1024x768x24" "$0" "$@"; fi
matchbox-window-manager -use_titlebar no >/dev/null 2>&1 &
wm=$!
sleep 0.5
"$@"
rc=$?
kill $wm 2>/dev/null
exit $rc
