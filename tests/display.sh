#!/bin/sh
# Runs a command on a virtual display of its own: starts Xvfb on a free display number, waits
# until it listens, runs the command there, stops the server again and removes the tests' temp folders.
n=100
while [ -e /tmp/.X$n-lock ] || [ -e /tmp/.X11-unix/X$n ]; do n=$((n + 1)); done
Xvfb :$n -screen 0 1280x1024x24 -nolisten tcp >/dev/null 2>&1 &
server=$!
i=0
while [ ! -S /tmp/.X11-unix/X$n ] && [ $i -lt 100 ]; do sleep 0.1; i=$((i + 1)); done
DISPLAY=:$n "$@"
status=$?
kill $server
rm -rf "${TMPDIR:-/tmp}/ogps-tests"
exit $status
