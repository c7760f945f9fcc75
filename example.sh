#!/usr/bin/env bash
# Builds and starts the example program, under xvfb-run when no display is set.
set -eu
cd "$(dirname "$0")"
dotnet build Example/Example.vbproj -c Release -nologo -v q
if [ -n "${DISPLAY:-}" ]; then run=""; else run="xvfb-run -a"; fi
MONO_IOMAP=all $run mono Example/bin/Release/net48/Example.exe
