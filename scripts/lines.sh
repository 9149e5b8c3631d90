# Sourced by test.sh and start.sh. Builds the stand-ins of stubs/, starts Xvfb where no
# display is set, and gives `line NAME`: a socat pair of pseudo-terminals, $lines/NAME for
# the program and $lines/NAME.dev for the device; `z1 NAME [GARBLE]` starts the Z1 stand-in
# on NAME.dev (flash memory $lines/NAME.hex, log $lines/NAME.log). The helpers end with the script.
set -e
cd "$(dirname "${BASH_SOURCE[0]}")/.."
lines=$(mktemp -d)
trap 'kill $(jobs -p) 2>/dev/null' EXIT
gcc -shared -fPIC -o "$lines/modemlines.so" stubs/modemlines.c -ldl
dotnet build stubs/Z1/Z1.vbproj
export LD_PRELOAD=$lines/modemlines.so
if [ -z "${DISPLAY:-}" ]; then
  Xvfb :87 -screen 0 1024x768x24 &
  export DISPLAY=:87
fi
line() {
  socat pty,raw,echo=0,link="$lines/$1" pty,raw,echo=0,link="$lines/$1.dev" &
  until [ -e "$lines/$1.dev" ]; do sleep 0.1; done
}
z1() {
  mono stubs/Z1/bin/Debug/net48/Z1.exe "$lines/$1.dev" "$lines/$1.hex" $2 >"$lines/$1.log" &
  until [ -s "$lines/$1.log" ]; do sleep 0.1; done
}
