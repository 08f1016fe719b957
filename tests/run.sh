#!/usr/bin/env bash
# Builds the program, its stand-ins and the tests, then runs the tests under Mono and Xvfb.
set -euo pipefail
cd "$(dirname "$0")/.."
# The device stand-in the tests start (TestEnv writes its process id) is ended with the run.
pid=tests/CymeLio.Tests/bin/Debug/net48/VMSim.pid
rm -f $pid
trap '[ ! -f $pid ] || kill $(cat $pid) 2>/dev/null || true' EXIT
# MONO_THREADS_PER_CPU: the firmware update's SOAP calls need a pool thread while its timer's ticks wait
# for the UI thread (see README).
export MONO_IOMAP=all MONO_REGISTRY_PATH="$PWD/stubs/registry" MONO_THREADS_PER_CPU=50
dotnet build stubs/VMSim/VMSim.vbproj -nologo -v q -clp:ErrorsOnly
dotnet build tests/CymeLio.Tests/CymeLio.Tests.vbproj -nologo -v q -clp:ErrorsOnly
xvfb-run -a dotnet test tests/CymeLio.Tests/CymeLio.Tests.vbproj --no-build -nologo --logger "console;verbosity=normal"
