#!/bin/sh
# Runs a whole update here: builds, packs the stand-in main program as updates.zip, serves it from
# the stand-in update server on 127.0.0.1:$PORT and runs the updater through it as its proxy.
# The server's certificate is made here and trusted only by Mono under HOME=$tmp.
set -e
cd "$(dirname "$0")"
PORT=${PORT:-8089}
dotnet build tests
tmp=$(mktemp -d)
mkdir "$tmp/served"
python3 -m zipfile -c "$tmp/served/updates.zip" stubs/StreamBeats/bin/Debug/net48/StreamBeats.exe
openssl req -x509 -newkey rsa:2048 -nodes -subj /CN=downloads.example -days 1 -keyout "$tmp/key.pem" -out "$tmp/cert.pem" 2>/dev/null
openssl pkcs12 -export -in "$tmp/cert.pem" -inkey "$tmp/key.pem" -out "$tmp/server.pfx" -passout pass: -keypbe PBE-SHA1-3DES -certpbe PBE-SHA1-3DES -macalg sha1
HOME=$tmp cert-sync --user "$tmp/cert.pem" >/dev/null
mono stubs/UpdateServer/bin/Debug/net48/UpdateServer.exe "$PORT" "$tmp/served" "$tmp/server.pfx" &
trap "kill $!; rm -r $tmp" EXIT
sleep 1
run="mono src/bin/Debug/net48/Updater.exe"
[ -n "$DISPLAY" ] || run="xvfb-run -a $run"
HOME=$tmp MONO_IOMAP=all http_proxy=http://127.0.0.1:$PORT $run
