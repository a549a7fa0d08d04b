#!/usr/bin/env bash
# Starts the stand-in for the maker's web server and the cloud gateway (StandInServer, see
# Program.vb) in the background on https://localhost:${STANDIN_PORT:-8443}. Idempotent: it makes
# the self-signed localhost certificate only when absent, trusts it for Mono (cert-sync --user),
# and builds and starts the server only when it does not already answer.
# Files: run/localhost.crt (PEM, e.g. curl --cacert), run/localhost.pfx, run/server-PORT.pid,
# run/server-PORT.log (PORT as above). Stop: kill "$(cat run/server-8443.pid)".
set -euo pipefail
here="$(cd "$(dirname "$0")" && pwd)"
run="$here/run"
port="${STANDIN_PORT:-8443}"
exe="$here/bin/Debug/net48/StandInServer.exe"
pidfile="$run/server-$port.pid"
logfile="$run/server-$port.log"
mkdir -p "$run"

if [ ! -f "$run/localhost.pfx" ]; then
    openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -subj "/CN=localhost" \
        -addext "subjectAltName=DNS:localhost,IP:127.0.0.1" \
        -keyout "$run/localhost.key" -out "$run/localhost.crt" 2>/dev/null
    # Mono reads PKCS#12 with the older 3DES/SHA1 protection, not OpenSSL 3's default.
    openssl pkcs12 -export -in "$run/localhost.crt" -inkey "$run/localhost.key" \
        -out "$run/localhost.pfx" -passout pass:standin \
        -certpbe PBE-SHA1-3DES -keypbe PBE-SHA1-3DES -macalg sha1
fi
# Twice: every localhost certificate has the same store file name, so when an older one is trusted,
# the first run's removal of it also deletes the new one; the second run adds it again.
cert-sync --quiet --user "$run/localhost.crt" >/dev/null
cert-sync --quiet --user "$run/localhost.crt" >/dev/null

answers() { curl -s -o /dev/null --cacert "$run/localhost.crt" "https://localhost:$port/test/heartbeats"; }

if answers; then
    echo "stand-in server already running on https://localhost:$port"
    exit 0
fi

dotnet build "$here/StandInServer.vbproj" -nologo -v q >"$run/build.log" 2>&1 || { cat "$run/build.log" >&2; exit 1; }

STANDIN_PORT="$port" STANDIN_CERT="$run/localhost.pfx" STANDIN_CERT_PASSWORD=standin \
    nohup mono "$exe" >>"$logfile" 2>&1 </dev/null &
echo $! >"$pidfile"

for _ in $(seq 1 50); do
    if answers; then
        echo "stand-in server started (pid $(cat "$pidfile")) on https://localhost:$port"
        exit 0
    fi
    sleep 0.2
done
echo "stand-in server did not answer on port $port; see $logfile" >&2
exit 1
