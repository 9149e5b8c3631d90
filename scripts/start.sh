#!/usr/bin/env bash
# Builds and starts ZallaTia.exe on $DISPLAY, with the Z1 stand-in on the other end of a serial line.
source "$(dirname "$0")/lines.sh"
line z1
z1 z1
dotnet build src/ZallaTia.vbproj
echo "Com Port: type $lines/z1 and press Connect."
echo "The Z1 stand-in keeps what it is flashed in $lines/z1.hex and logs what it receives to $lines/z1.log."
mono src/bin/Debug/net48/ZallaTia.exe
