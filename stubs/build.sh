#!/usr/bin/env bash
# Builds the native stand-ins (libuser32.so, libkernel32.so) into the folder given, which is
# the output folder of the program or tests that load the libraries.
set -e
here=$(cd "$(dirname "$0")" && pwd)
out=${1:?output folder}
mkdir -p "$out"
for name in user32 kernel32; do
  gcc -shared -fPIC -O2 -o "$out/lib$name.so" "$here/$name.c"
done
