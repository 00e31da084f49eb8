#!/usr/bin/env bash
# Builds, recreates the database from the schema and sample data and runs the xunit tests under mono.
set -euo pipefail
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
dotnet build tests/App.Tests.vbproj -nologo -v q
scripts/setup-db.sh
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
mono "$runner" tests/bin/Debug/net48/App.Tests.dll -noshadow
