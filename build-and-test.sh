#!/usr/bin/env bash
# Builds everything (the stand-ins in stubs/ included) and runs every test under Mono.
# Starts Xvfb when no DISPLAY is set, and the stand-in server (stubs/StandInServer/start.sh) when
# it is not running; stops what it started on exit.
set -euo pipefail
root="$(cd "$(dirname "$0")" && pwd)"
export MONO_IOMAP=all

dotnet build "$root/AirMouse/src/AirMouse.vbproj" -nologo -v q
dotnet build "$root/UIHelperSecure/src/App.vbproj" -nologo -v q
dotnet build "$root/AirMouse/tests/AirMouse.Tests.vbproj" -nologo -v q

started=""
trap 'kill $started 2>/dev/null || true' EXIT
if [ -z "${DISPLAY:-}" ]; then
    export DISPLAY=:99
    Xvfb "$DISPLAY" -screen 0 1280x1024x24 >/dev/null 2>&1 &
    started="$!"
    sleep 1
fi
standin="$("$root/stubs/StandInServer/start.sh")"
echo "$standin"
case "$standin" in *"server started"*) started="$started $(cat "$root/stubs/StandInServer/run/server-${STANDIN_PORT:-8443}.pid")" ;; esac

runner="$(ls "${NUGET_PACKAGES:-$HOME/.nuget/packages}"/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)"
mono "$runner" "$root/AirMouse/tests/bin/Debug/net48/AirMouse.Tests.dll" -noshadow "$@"
