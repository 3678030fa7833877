#!/bin/bash
# Starts Cynevex with its stand-ins: the GameServer stand-in (game server and dictionary site) on
# 127.0.0.1, reached through http_proxy, and the browser engine stand-in (MONO_BROWSER_ENGINE=webkit).
# The server stops when Cynevex ends. Arguments Key=Value go to the server (see settings.txt),
# e.g. run-cynevex.sh Version=9.0.0 Rooms=salon1. PORT sets the port (default 8765).
set -e
here=$(cd "$(dirname "$0")" && pwd)
root=$(cd "$here/../.." && pwd)
port=${PORT:-8765}
app=$root/src/Cynevex/bin/Debug/net48/Cynevex.exe
dotnet build -nologo -v q "$here/GameServer.vbproj"
dotnet build -nologo -v q "$root/src/Cynevex/Cynevex.vbproj"
mono "$here/bin/Debug/net48/GameServer.exe" "$port" "$@" &
server=$!
trap 'kill $server 2>/dev/null' EXIT
trap 'exit 143' INT TERM
for i in $(seq 50); do (exec 3<>/dev/tcp/127.0.0.1/$port) 2>/dev/null && break; sleep 0.2; done
export http_proxy=http://127.0.0.1:$port MONO_BROWSER_ENGINE=webkit
unset HTTP_PROXY no_proxy NO_PROXY
cd "$(dirname "$app")"
if [ -n "$DISPLAY" ]; then mono "$app"; else xvfb-run -a mono "$app"; fi
