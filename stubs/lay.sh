#!/usr/bin/env bash
# Builds the native stand-ins and lays them in the folder given (the program's or the tests' output
# folder, which is also their working folder): libptyioctl.so for LD_PRELOAD, the file named
# "bin\PICBOOT.dll", under which Mono finds the program's Declare ... Lib "bin\PICBOOT.dll", and the
# unzip stand-in both as "bin\unzip.exe", the name Mono's Shell looks for, and as bin/unzip.exe,
# the path it then starts.
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
mkdir -p "$1"
gcc -shared -fPIC -O2 -o "$1/libptyioctl.so" "$here/ptyioctl.c" -ldl
gcc -shared -fPIC -O2 -o "$1/bin\\PICBOOT.dll" "$here/picboot.c"
mkdir -p "$1/bin"
cp "$here/unzip.sh" "$1/bin/unzip.exe"
cp "$here/unzip.sh" "$1/bin\\unzip.exe"
