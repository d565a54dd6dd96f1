#!/bin/sh
# Runs a whole update here: builds, packs the stand-in main program as updates.zip, serves it from
# the stand-in update server on 127.0.0.1:$PORT and runs the updater through it as its proxy.
set -e
cd "$(dirname "$0")"
PORT=${PORT:-8089}
dotnet build tests
served=$(mktemp -d)
python3 -m zipfile -c "$served/updates.zip" stubs/StreamBeats/bin/Debug/net48/StreamBeats.exe
mono stubs/UpdateServer/bin/Debug/net48/UpdateServer.exe "$PORT" "$served" &
trap "kill $!; rm -r $served" EXIT
sleep 1
run="mono src/bin/Debug/net48/Updater.exe"
[ -n "$DISPLAY" ] || run="xvfb-run -a $run"
MONO_IOMAP=all http_proxy=http://127.0.0.1:$PORT $run
