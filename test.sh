#!/usr/bin/env bash
# Builds everything and runs the tests against the SQL Server stand-in, started here on port 14330
# with a data folder of its own. MONO_IOMAP as for the program: tests that call it in process have
# it read its settings files beside the test assembly (tests/EDKB09.Tests/Eintritt.vb).
set -eu
cd "$(dirname "$0")"
dotnet build EDKB09.sln -v q -nologo
daten=$(mktemp -d)
mono stubs/SqlServer/bin/Debug/net48/SqlServer.exe 14330 "$daten" db > "$daten/server.log" 2>&1 &
server=$!
trap 'kill $server 2>/dev/null || true; rm -rf "$daten"' EXIT
for i in $(seq 100); do grep -q listening "$daten/server.log" && break; sleep 0.2; done
MONO_IOMAP=all EDKB09_SQL_PORT=14330 dotnet test EDKB09.sln --no-build -nologo
