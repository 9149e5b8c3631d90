#!/usr/bin/env bash
# Installs, as root, what the build, the tests and the program need beside the dotnet SDK:
# Mono with Windows Forms (mono-devel holds the facades that the test host loads), Xvfb,
# socat for the serial lines, x11-utils to find the program's window, and gcc.
set -e
apt-get update
DEBIAN_FRONTEND=noninteractive apt-get install -y --no-install-recommends \
  mono-devel libmono-system-windows-forms4.0-cil xvfb socat x11-utils gcc libc6-dev
