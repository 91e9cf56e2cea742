#!/usr/bin/env bash
# Starts G-Irudia: the stand-in map server (stubs/services) and the stand-in CAD (stubs/ZwCAD) with the
# plug-in loaded; under Xvfb when there is no display. Lines typed on standard input go to the CAD command line.
set -eo pipefail
cd "$(dirname "$0")"
[ -f GIrudia/bin/Debug/G-Irudia.dll ] || ./build.sh
export MONO_IOMAP=all FONTCONFIG_FILE="$PWD/stubs/fonts/fonts.conf"
mono stubs/services/bin/Debug/GIrudiaServices.exe "${GIRUDIA_PORT:-8765}" &
server=$!
trap 'kill $server 2>/dev/null' EXIT
cad="mono stubs/ZwCAD/bin/Debug/ZwCAD.exe GIrudia/bin/Debug/G-Irudia.dll"
if [ -z "$DISPLAY" ]; then cad="xvfb-run -a -s \"-screen 0 1280x1024x24\" $cad"; fi
eval "$cad"
