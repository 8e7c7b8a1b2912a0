#!/bin/sh
# Builds and starts turboExecutive with the stand-ins it needs: the registry seed
# (stubs/seed-registry.sh) and the app.example server (stubs/app.example/serve.sh). Without a
# display it runs under Xvfb with a window manager and a tray (openbox, tint2). Run as root.
set -e
cd "$(dirname "$0")"
dotnet build stubs/ToastNotificationDesktop -v q -nologo
stubs/seed-registry.sh
stubs/app.example/serve.sh &
server=$!
trap 'kill $server' EXIT
if [ -z "$DISPLAY" ]; then
    xvfb-run -a sh -c 'openbox & tint2 & sleep 1; mono src/bin/Debug/net48/turboExecutive.exe'
else
    mono src/bin/Debug/net48/turboExecutive.exe
fi
