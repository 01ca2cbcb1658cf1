#!/usr/bin/env bash
# Answers the next dialog titled $1 as a user would: types $2 and presses Return, or presses Escape when no $2 is given.
# A dialog of the same title that is still on screen when this prints "ready" is left alone.
find() { xdotool search --maxdepth 1 --onlyvisible --name "^$1\$"; }
old=$(find "$1")
echo ready
until dialog=$(find "$1" | grep -vxF -e "$old" | head -n 1) && [ -n "$dialog" ]; do sleep 0.2; done
xdotool windowfocus --sync "$dialog"
sleep 1
if [ $# -gt 1 ]; then xdotool type "$2"; xdotool key Return; else xdotool key Escape; fi
