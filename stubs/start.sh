#!/usr/bin/env bash
# Builds the program and the stand-ins, starts the instrument stand-in on /dev/ttyUSB0, runs the
# program from its output folder, and stops the stand-in when the program ends.
set -euo pipefail
root=$(cd "$(dirname "$0")/.." && pwd)
out="$root/src/bin/Debug/net48"
dotnet build "$root/src" -v q -nologo
dotnet build "$root/stubs/Instrument" -v q -nologo
bash "$root/stubs/lay.sh" "$out"
cd "$out"
mono "$root/stubs/Instrument/bin/Debug/net48/Instrument.exe" /dev/ttyUSB0 &
instrument=$!
trap 'kill $instrument' EXIT
sleep 2
LD_PRELOAD="$out/libptyioctl.so" MONO_IOMAP=all mono Stripemaster.exe
