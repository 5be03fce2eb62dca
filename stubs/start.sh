#!/bin/bash
# Starts PPSave with its stand-ins: the Dreambox (stubs/dreambox.py, FTP on 127.0.0.1:21 and
# telnet on 127.0.0.1:23) and the update site (http.server on 127.0.0.1:8000 over stubs/web).
# Builds first; on the first start PPSave.conf points the box IP at 127.0.0.1.
set -e
cd "$(dirname "$0")/.."
dotnet build src -v q -nologo
bin=src/bin/Debug/net48
[ -f $bin/PPSave.conf ] || printf '[DREAMBOX]\nIP=127.0.0.1\n' > $bin/PPSave.conf
/usr/bin/python3 stubs/dreambox.py & box=$!
/usr/bin/python3 -m http.server 8000 --bind 127.0.0.1 --directory stubs/web & web=$!
trap 'kill $box $web' EXIT
sleep 1
MONO_IOMAP=all mono $bin/PPSave.exe
