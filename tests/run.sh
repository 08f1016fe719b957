#!/usr/bin/env bash
# Builds the program, its stand-ins and the tests, then runs the tests under Mono and Xvfb.
set -euo pipefail
cd "$(dirname "$0")/.."
# The device stand-ins the tests start are ended with the run.
trap 'pkill -f "$PWD/stubs/VMSim/bin/" || true' EXIT
export MONO_IOMAP=all MONO_REGISTRY_PATH="$PWD/stubs/registry"
dotnet build stubs/VMSim/VMSim.vbproj -nologo -v q -clp:ErrorsOnly
dotnet build tests/CymeLio.Tests/CymeLio.Tests.vbproj -nologo -v q -clp:ErrorsOnly
xvfb-run -a dotnet test tests/CymeLio.Tests/CymeLio.Tests.vbproj --no-build -nologo --logger "console;verbosity=normal"
