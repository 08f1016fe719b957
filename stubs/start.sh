#!/usr/bin/env bash
# Starts CymeLio with the stand-ins it needs: builds, starts VMSim (the device stand-in) on 127.0.0.1,
# writes CymeLio.ini beside CymeLio.exe when there is none, then runs CymeLio.exe under Mono
# (under xvfb-run when there is no display). PORT sets VMSim's port (default 4000).
set -euo pipefail
cd "$(dirname "$0")/.."
PORT=${PORT:-4000}
dotnet build stubs/VMSim/VMSim.vbproj -nologo -v q
dotnet build src/CymeLio.vbproj -nologo -v q
# MONO_THREADS_PER_CPU: the firmware update's SOAP calls need a pool thread while its timer's ticks wait
# for the UI thread (see README).
export MONO_IOMAP=all MONO_REGISTRY_PATH="$PWD/stubs/registry" MONO_THREADS_PER_CPU=50
# The USB key of the WMI stand-in (stubs/System.Management): a folder.
export CYMELIO_USBKEY=${CYMELIO_USBKEY:-/tmp/cymelio-usbkey}
mkdir -p "$CYMELIO_USBKEY"
out=src/bin/Debug/net48
[ -f $out/CymeLio.ini ] || printf '[Settings]\nTCP/IP=127.0.0.1\nPort=%s\n' "$PORT" > $out/CymeLio.ini
# The VMLink search's groups: VMSim's VMLink stand-in on 127.<PORT/256>.<PORT%256>.2.
vml=127.$((PORT>>8)).$((PORT&255)).2
grep -q '^\[VMLink\]' $out/CymeLio.ini || printf '[VMLink]\nGroup1=%s\nGroup2=%s\n' $vml $vml >> $out/CymeLio.ini
# The sample firmware package of VMSim's SCADA web service: /tmp/cymelio-pkg/sample.bspkg.
mono stubs/VMSim/bin/Debug/net48/VMSim.exe --make-package /tmp/cymelio-pkg
mono stubs/VMSim/bin/Debug/net48/VMSim.exe --port "$PORT" &
sim=$!
trap 'kill $sim 2>/dev/null' EXIT
if [ -n "${DISPLAY:-}" ]; then mono $out/CymeLio.exe; else xvfb-run -a -s "-screen 0 1024x768x24" mono $out/CymeLio.exe; fi
