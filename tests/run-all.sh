#!/usr/bin/env bash
# Builds the whole solution and runs every test project under Mono, against the SQL Server
# stand-in (stubs/SqlServer) on this machine and, for the forms, an Xvfb display.
set -euo pipefail
cd "$(dirname "$0")/.."
dotnet build BackEnd.sln -nologo -v q

export BACKEND_SQL_PORT=${BACKEND_SQL_PORT:-14377}
export BACKEND_SQL_SERVER="127.0.0.1,$BACKEND_SQL_PORT"
export BACKEND_SQL_PASSWORD="Test#$RANDOM$RANDOM"
DATA=/tmp/backend-sql-$$-$RANDOM
mkdir -p "$DATA"
dotnet stubs/SqlServer/bin/Debug/net10.0/SqlServerStandIn.dll --port "$BACKEND_SQL_PORT" \
    --data "$DATA" --sa-password "$BACKEND_SQL_PASSWORD" > "$DATA.log" 2>&1 &
SERVER=$!
DISPLAY_NUMBER=${DISPLAY_NUMBER:-97}
Xvfb ":$DISPLAY_NUMBER" -screen 0 1280x1024x24 > /dev/null 2>&1 &
XVFB=$!
trap 'kill $SERVER $XVFB 2>/dev/null || true' EXIT
export DISPLAY=":$DISPLAY_NUMBER" MONO_IOMAP=all
for _ in $(seq 100); do
    (echo > "/dev/tcp/127.0.0.1/$BACKEND_SQL_PORT") 2>/dev/null && break
    sleep 0.2
done

PACKAGES=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
timeout 1800 mono "$PACKAGES/xunit.runner.console/2.9.3/tools/net452/xunit.console.exe" \
    tests/*/bin/Debug/net48/*.Tests.dll -noappdomain
