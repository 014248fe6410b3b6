#!/usr/bin/env bash
# Builds the whole solution and runs every test project under Mono.
set -euo pipefail
cd "$(dirname "$0")/.."
dotnet build BackEnd.sln -nologo -v q
PACKAGES=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
mono "$PACKAGES/xunit.runner.console/2.9.3/tools/net452/xunit.console.exe" \
    tests/*/bin/Debug/net48/*.Tests.dll
