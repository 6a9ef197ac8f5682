#!/usr/bin/env bash
# Builds everything and runs all tests (installs what is missing first).
set -e
cd "$(dirname "$0")"
bash install.sh
source services.sh
mkdir -p "$RUN_DIR"
dotnet build tests/DraleLia.Tests/DraleLia.Tests.vbproj
dotnet build tests/RTE.Tests/RTE.Tests.csproj
trap stop_services EXIT
start_mail
start_pg
start_tds
xunit="$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)"
mono "$xunit" tests/DraleLia.Tests/bin/Debug/net48/DraleLia.Tests.dll \
              tests/RTE.Tests/bin/Debug/net48/RTE.Tests.dll -noshadow
