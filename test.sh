#!/usr/bin/env bash
# Builds every project of G-Irudia and runs the tests under Mono (and Xvfb when there is no display).
set -eo pipefail
cd "$(dirname "$0")"
./build.sh
export FONTCONFIG_FILE="$PWD/stubs/fonts/fonts.conf"
runner="$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
cd tests/bin/Debug
export MONO_IOMAP=all
if [ -z "$DISPLAY" ]; then
  exec xvfb-run -a -s "-screen 0 1280x1024x24" mono "$runner" Tests.dll -parallel none -noshadow "$@"
fi
exec mono "$runner" Tests.dll -parallel none -noshadow "$@"
