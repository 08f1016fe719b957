#!/usr/bin/env bash
# Starts CymeLio with the stand-ins it needs: builds, starts VMSim (the device stand-in) on 127.0.0.1,
# writes CymeLio.ini beside CymeLio.exe when there is none, then runs CymeLio.exe under Mono
# (under xvfb-run when there is no display). PORT sets VMSim's port (default 4000).
set -euo pipefail
cd "$(dirname "$0")/.."
PORT=${PORT:-4000}
dotnet build stubs/VMSim/VMSim.vbproj -nologo -v q
dotnet build src/CymeLio.vbproj -nologo -v q
export MONO_IOMAP=all MONO_REGISTRY_PATH="$PWD/stubs/registry"
out=src/bin/Debug/net48
[ -f $out/CymeLio.ini ] || printf '[Settings]\nTCP/IP=127.0.0.1\nPort=%s\n' "$PORT" > $out/CymeLio.ini
mono stubs/VMSim/bin/Debug/net48/VMSim.exe --port "$PORT" &
sim=$!
trap 'kill $sim 2>/dev/null' EXIT
if [ -n "${DISPLAY:-}" ]; then mono $out/CymeLio.exe; else xvfb-run -a -s "-screen 0 1024x768x24" mono $out/CymeLio.exe; fi
