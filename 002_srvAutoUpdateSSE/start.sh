#!/usr/bin/env bash
# Starts srvAutoUpdateSSE as the Windows service manager would: under Mono's mono-service, in the
# foreground, with an X display and MONO_IOMAP=all. The download servers' stand-in serves
# DOWNLOADS (default: 002_srvAutoUpdateSSE/downloads) and the service reaches it through
# http_proxy. SIGTERM to the pid in bin/.../srvAutoUpdateSSE.lock stops it: OnStop.
set -eu
here=$(cd "$(dirname "$0")" && pwd)
bin=$here/src/bin/Debug/net48
downloads=${DOWNLOADS:-$here/downloads}
mkdir -p "$downloads"
ln -sf /usr/lib/mono/4.5/mono-service.exe "$bin/mono-service.exe"
python3 "$here/../stubs/download-servers/server.py" "$downloads" 8093 &
srv=$!
trap 'kill $srv' EXIT
export http_proxy=http://127.0.0.1:8093 MONO_IOMAP=all
xvfb-run -a -s -noreset mono "$bin/mono-service.exe" -l:"$bin/srvAutoUpdateSSE.lock" "$bin/srvAutoUpdateSSE.exe"
