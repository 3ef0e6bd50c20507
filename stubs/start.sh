#!/bin/bash
# Starts the program against the stand-ins on this machine: the messenger server (ports 18630 and
# 18631) and the web services (port 8090) in the background, then the program under Xvfb with
# MONO_IOMAP=all, stubs/local.config beside it and stubs/bin (xdg-open) first on the PATH.
# Extra arguments go to the web services (e.g. --account alice@example.com:secret:Alice).
set -e
root=$(cd "$(dirname "$0")/.." && pwd)
cd "$root"
[ stubs/win32/libmdwin32.so -nt stubs/win32/win32.c ] || gcc -shared -fPIC -O2 -o stubs/win32/libmdwin32.so stubs/win32/win32.c -ldl -lX11 -lXext
dotnet build MessengerDiscovery2.sln -v q -nologo
out=002_MessengerDiscovery2/src/bin/Debug/net48
cp stubs/local.config "$out/"
mono stubs/MessengerServer/bin/Debug/net48/MessengerServer.exe 18630 18631 > /tmp/messenger-server.log 2>&1 &
mono stubs/WebServices/bin/Debug/net48/WebServices.exe --port 8090 "$@" > /tmp/web-services.log 2>&1 &
# The display, as tests/run starts it: Xvfb writes the display's number once it takes connections
# (-displayfd), where xvfb-run can wait for ever for a ready signal sent before its `wait`.
ready=$(mktemp)
Xvfb ":${MD_DISPLAY:-99}" -displayfd 3 -screen 0 1280x1024x24 -ac 3> "$ready" 2>/dev/null &
trap 'kill $(jobs -p) 2>/dev/null; rm -f "$ready"' EXIT
until [ -s "$ready" ]; do kill -0 $! || exit 1; sleep 0.1; done
export DISPLAY=:$(cat "$ready")
cd "$out"
# trayer (Debian package) is the system tray the tray icon docks in, where it is installed.
(command -v trayer >/dev/null && trayer --edge top --align right --widthtype request --height 24 &); sleep 1
PATH="$root/stubs/bin:$PATH" MONO_IOMAP=all mono MessengerDiscovery2.exe
