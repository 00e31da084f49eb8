#!/usr/bin/env bash
# Builds, recreates the database from the schema and sample data, starts the site on port 8091 for the
# page tests, runs the xunit tests under mono and stops the site.
set -euo pipefail
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
dotnet build tests/App.Tests.vbproj -nologo -v q
HTTP_PORT=8091 FCGI_PORT=9091 scripts/start.sh
trap 'HTTP_PORT=8091 FCGI_PORT=9091 scripts/stop.sh' EXIT
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
set +e
SITE_URL=http://127.0.0.1:8091 mono "$runner" tests/bin/Debug/net48/App.Tests.dll -noshadow | tee obj-test.log
status=${PIPESTATUS[0]}
set -e
grep -o 'Total: [0-9]*, Errors: [0-9]*, Failed: [0-9]*, Skipped: [0-9]*' obj-test.log |
    awk -F'[:,] *' '{ print $2 - $4 - $6 - $8 " passed, " $4 + $6 " failed, " $8 " skipped" }'
rm -f obj-test.log
exit "$status"
