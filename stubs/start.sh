#!/usr/bin/env bash
# Starts the setup program with the stand-ins of stubs/ (see env.sh). Without a display it runs
# under Xvfb with openbox.
source "$(dirname "$0")/env.sh"
exe="$here/../WindowsApplication1/src/bin/Release/net48/WindowsApplication1.exe"
if [ -z "${DISPLAY:-}" ]; then
  exec xvfb-run -a -s "-screen 0 1024x768x24" bash -c 'openbox >/dev/null 2>&1 & sleep 1; exec mono "$0" "$@"' "$exe" "$@"
fi
exec mono "$exe" "$@"
