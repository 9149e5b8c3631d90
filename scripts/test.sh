#!/usr/bin/env bash
# Builds and runs all tests: lines z1 (Z1 stand-in), garble (Z1 stand-in that takes record 2
# as garbled once) and silent (nothing on the other end).
source "$(dirname "$0")/lines.sh"
line z1
z1 z1
line garble
z1 garble 2
line silent
ZALLATIA_LINES=$lines dotnet test tests/ZallaTia.Tests.vbproj
