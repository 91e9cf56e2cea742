#!/usr/bin/env bash
# Builds every project of G-Irudia, and user32's stand-in (stubs/user32) beside the plug-in and the tests.
set -eo pipefail
cd "$(dirname "$0")"
dotnet build G-Irudia.slnx -nologo -v q -clp:ErrorsOnly
for d in GIrudia/bin/Debug tests/bin/Debug; do
  gcc -shared -fPIC -O2 -o "$d/libuser32.so" stubs/user32/user32.c -lX11
done
