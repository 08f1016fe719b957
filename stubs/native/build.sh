#!/bin/sh
# Builds the native stand-ins DllBckup.dll and dllAnalisiFile.dll into folder $1 (the folder of CymeLio.exe).
set -e
out=$(cd "${1:?usage: build.sh <folder of CymeLio.exe>}" && pwd)
cd "$(dirname "$0")"
gcc -shared -fPIC -o "$out/DllBckup.dll" DllBckup.c
gcc -shared -fPIC -o "$out/dllAnalisiFile.dll" dllAnalisiFile.c
