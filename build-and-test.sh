#!/usr/bin/env bash
# Builds everything (the stand-ins in stubs/ included) and runs every test under Mono.
# Starts Xvfb when no DISPLAY is set, and the stand-in server (stubs/StandInServer/start.sh).
set -euo pipefail
root="$(cd "$(dirname "$0")" && pwd)"
export MONO_IOMAP=all

dotnet build "$root/002_AirMouse/src/AirMouse.vbproj" -nologo -v q
dotnet build "$root/001_My/src/App.vbproj" -nologo -v q
dotnet build "$root/002_AirMouse/tests/AirMouse.Tests.vbproj" -nologo -v q

if [ -z "${DISPLAY:-}" ]; then
    export DISPLAY=:99
    Xvfb "$DISPLAY" -screen 0 1280x1024x24 >/dev/null 2>&1 &
    trap 'kill $! 2>/dev/null || true' EXIT
    sleep 1
fi
"$root/stubs/StandInServer/start.sh"

runner="$(ls "${NUGET_PACKAGES:-$HOME/.nuget/packages}"/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)"
mono "$runner" "$root/002_AirMouse/tests/bin/Debug/net48/AirMouse.Tests.dll" -noshadow "$@"
