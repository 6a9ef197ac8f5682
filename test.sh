#!/usr/bin/env bash
# Builds everything and runs all tests (installs what is missing first).
set -e
cd "$(dirname "$0")"
bash install.sh
source services.sh
mkdir -p "$RUN_DIR"
dotnet build tests/DraleLia.Tests/DraleLia.Tests.vbproj   # builds the web application too
dotnet build tests/RTE.Tests/RTE.Tests.csproj
trap stop_services EXIT
start_mail
start_pg
start_tds
start_web
xunit="$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)"
set +e
mono "$xunit" tests/DraleLia.Tests/bin/Debug/net48/DraleLia.Tests.dll \
              tests/RTE.Tests/bin/Debug/net48/RTE.Tests.dll -noshadow | tee "$RUN_DIR/xunit.log"
status=${PIPESTATUS[0]}
awk '/GRAND TOTAL:/ { print "tests: " $3-$4-$5-$6 " passed, " $4+$5 " failed, " $6 " skipped" }' "$RUN_DIR/xunit.log"
exit $status
