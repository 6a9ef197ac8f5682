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
xunit="$(dirname "$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)")"
# DraleLia.Tests run in the runner's own AppDomain (unloading it hung Mono now and then), with the
# test's App.config as the runner's config: a copy of the runner beside the tests.
vb=tests/DraleLia.Tests/bin/Debug/net48
cp "$xunit"/xunit.console.exe "$xunit"/xunit.runner.*.dll "$vb"/
cp "$vb"/DraleLia.Tests.dll.config "$vb"/xunit.console.exe.config
set +e
timeout 1800 mono "$vb"/xunit.console.exe "$vb"/DraleLia.Tests.dll -noshadow -noappdomain | tee "$RUN_DIR/xunit.log"
status=${PIPESTATUS[0]}
timeout 1800 mono "$xunit"/xunit.console.exe tests/RTE.Tests/bin/Debug/net48/RTE.Tests.dll -noshadow | tee -a "$RUN_DIR/xunit.log"
[ "${PIPESTATUS[0]}" = 0 ] || status=1
awk -F'[:,]' '/Total:/ { t += $2; f += $4 + $6; s += $8 }
  END { print "tests: " t - f - s " passed, " f " failed, " s " skipped" }' "$RUN_DIR/xunit.log"
exit $status
