#!/bin/bash
# Starts the device stand-in on one end of a pseudo-terminal pair (socat) and prints the port,
# the other end, to pick in the programs' COM list. Ctrl-C stops both.
# Usage: bash stubs/start.sh [PORT [IMAGE [VERSION [MODEL]]]]
set -e
cd "$(dirname "$0")"
port=${1:-/dev/ttyUSBsdm}
image=${2:-/tmp/sdm6000.img}
[ -f ptyserial.so ] || gcc -shared -fPIC -O2 -o ptyserial.so ptyserial.c -ldl
exe=SDM6000Dev/bin/Debug/net48/SDM6000Dev.exe
[ -f $exe ] || dotnet build -nologo -v q SDM6000Dev
trap 'kill $(jobs -p) 2>/dev/null' EXIT
trap 'exit 1' INT TERM
dev=/tmp/sdm6000-dev-$(basename "$port")
socat pty,raw,echo=0,link="$port" pty,raw,echo=0,link="$dev" &
while [ ! -e "$port" ] || [ ! -e "$dev" ]; do sleep 0.1; done
echo "Port: $port"
LD_PRELOAD=$PWD/ptyserial.so mono $exe "$dev" "$image" "${@:3}" &
wait $!
