#!/usr/bin/env bash
# Builds the native stand-ins and lays them in the folder given (the program's or the tests' output
# folder, which is also their working folder): libptyioctl.so for LD_PRELOAD.
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
mkdir -p "$1"
gcc -shared -fPIC -O2 -o "$1/libptyioctl.so" "$here/ptyioctl.c" -ldl
