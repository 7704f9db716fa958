#!/usr/bin/env bash
# Installs what is missing, starts MariaDB and the site with the sample data, builds and runs
# the tests against the site, then stops what it started.
set -u
cd "$(dirname "$0")/.."
source scripts/services.sh
trap stop_services EXIT
start_services stubs/sample.sql || exit 1
dotnet build tests/ReceiveFromPO.Tests.vbproj -nologo -v:q || exit 1
packages=$(dotnet nuget locals global-packages --list | sed 's/^global-packages: //')
mono "$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" tests/bin/ReceiveFromPO.Tests.dll -parallel none | tee run/tests.log
status=${PIPESTATUS[0]}
sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\), Skipped: \([0-9]*\).*/echo "$((\1-\2-\3-\4)) passed, $((\2+\3)) failed, \4 skipped"/p' run/tests.log | bash
exit $status
