#!/usr/bin/env bash
# Starts AirMouse as its users run it, here on its stand-ins: the stand-in server (maker's server
# and cloud gateway), the desktop stand-in (libdesktopstub.so, mapped by AirMouse.exe.config), and
# Mono under the current DISPLAY. Build first with ./build-and-test.sh (or dotnet build).
set -euo pipefail
root="$(cd "$(dirname "$0")" && pwd)"
"$root/stubs/StandInServer/start.sh"
export MONO_IOMAP=all
export AIRMOUSE_USER32_LOG="${AIRMOUSE_USER32_LOG:-$root/stubs/desktop/user32.log}"
export AIRMOUSE_DESKTOP="${AIRMOUSE_DESKTOP:-$root/stubs/desktop/desktop.txt}"
cd "$root/002_AirMouse/src/bin/Debug/net48"
exec mono AirMouse.exe "$@"
