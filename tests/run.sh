#!/bin/bash
# Builds both programs, the stand-in and the tests, starts the stand-ins that the tests use
# (and Xvfb when there is no display), then runs the tests under mono.
set -e
cd "$(dirname "$0")/.."
dotnet build -nologo -v q
dev=/tmp/sdm6000-tests
rm -rf $dev && mkdir -p $dev
trap 'kill $(jobs -p) 2>/dev/null; wait' EXIT
if [ -z "$DISPLAY" ]; then
  Xvfb :98 -screen 0 1024x768x24 >/dev/null 2>&1 &
  export DISPLAY=:98
fi
start() {
  bash stubs/start.sh /dev/ttyUSB$1 $dev/$1.img "${@:2}" > $dev/$1.log 2>&1 &
  until grep -q '^Device' $dev/$1.log; do sleep 0.2; done
}
start test
start old 00045
start other 10100 SDM5000
head -c 65536 /dev/zero | tr '\0' '\377' > $dev/small.img
start small
socat pty,raw,echo=0,link=/dev/ttyUSBmute pty,raw,echo=0 &
packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
LD_PRELOAD=$PWD/stubs/ptyserial.so mono "$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
  tests/bin/Debug/net48/SDM6000Tests.dll -parallel none -noappdomain
