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
cd "$root/AirMouse/src/bin/Debug/net48"
# Mono names another process after its executable file, so AirMouse runs on a copy of the Mono
# runtime named AirMouse: its single-instance check looks for other processes by that name.
runtime="${TMPDIR:-/tmp}/airmouse-bin/AirMouse"
mkdir -p "$(dirname "$runtime")"
[ "$runtime" -nt "$(readlink -f "$(command -v mono)")" ] || cp "$(readlink -f "$(command -v mono)")" "$runtime"
exec -a AirMouse "$runtime" AirMouse.exe "$@"
