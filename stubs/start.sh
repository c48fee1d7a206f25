#!/bin/sh
# Starts one program as its callers do: stubs/start.sh MainApp|ExtendedApp ARG
# Builds both programs if needed, lays out a fresh sample drive ($DRIVE, default /tmp/dts-drive),
# serves the stand-in update server (stubs/server) on 127.0.0.1:$PORT (default 8765) with its log in
# $DRIVE/server.log, and runs the program from the drive on the current DISPLAY. The stand-ins record
# what they were asked in $DRIVE/stubs.log.
set -e
here=$(cd "$(dirname "$0")" && pwd)
top=$(dirname "$here")
APP=$1
shift
PORT=${PORT:-8765}
DRIVE=${DRIVE:-/tmp/dts-drive}
[ -f "$top/WindowsFormsApplication5/bin/Debug/net48/MainApp.exe" ] && [ -f "$top/WindowsApplication66/bin/Debug/net48/ExtendedApp.exe" ] || dotnet build "$top/DTS-CAD.sln"
"$here/layout.sh" "$DRIVE" "http://127.0.0.1:$PORT/"
python3 -m http.server "$PORT" --bind 127.0.0.1 --directory "$here/server" 2> "$DRIVE/server.log" &
server=$!
trap 'kill $server' EXIT
sleep 1
cd "$DRIVE"
PATH="$here/bin:$PATH" LANG=C.UTF-8 mono "C:\\DTS-CAD\\INTGR\\Bin\\$APP.exe" "$@"
