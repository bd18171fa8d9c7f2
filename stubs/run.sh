#!/usr/bin/env bash
# Builds the stand-ins and starts them in the background on 127.0.0.1:${STUBS_PORT:-18080}.
set -euo pipefail
cd "$(dirname "$0")"
port="${STUBS_PORT:-18080}"
if [ -f "stubs.$port.pid" ]; then kill "$(cat "stubs.$port.pid")" 2>/dev/null || true; sleep 0.5; fi
dotnet build Stubs.vbproj -nologo -v q -o bin/run >/dev/null
MONO_IOMAP=all nohup mono bin/run/Stubs.exe "$port" > "stubs.$port.log" 2>&1 &
echo $! > "stubs.$port.pid"
for _ in $(seq 60); do
    kill -0 "$(cat "stubs.$port.pid")" 2>/dev/null || break
    curl -s -o /dev/null "http://127.0.0.1:$port/" && exit 0
    sleep 0.5
done
echo "the stand-ins did not start: see stubs/stubs.$port.log" >&2
exit 1
