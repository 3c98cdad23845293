#!/bin/bash
# Builds the loader, the stand-ins and the tests, then runs the tests under Xvfb against the SQL
# Server stand-in, serving a copy of its sample data.
set -euo pipefail
cd "$(dirname "$0")/.."
dotnet build stubs/SqlServer/SqlServer.vbproj -nologo -v q
dotnet build tests/Tests.vbproj -nologo -v q

work=$(mktemp -d)
port=14331
cp stubs/SqlServer/SampleData.xml "$work/data.xml"
mono stubs/SqlServer/bin/Debug/net48/SqlServer.exe $port "$work/data.xml" > "$work/server.log" 2>&1 &
server=$!
trap 'kill $server 2>/dev/null || true; rm -rf "$work"' EXIT
for _ in $(seq 100); do grep -q Listening "$work/server.log" && break; sleep 0.1; done

export LOADER_TEST_DATA="$work/data.xml" LOADER_SAMPLE_DATA="$PWD/stubs/SqlServer/SampleData.xml" FONTCONFIG_FILE="$PWD/fonts.conf"
xvfb-run -a mono --debug tests/bin/Debug/net48/CorporateOrganizerOperationValue.Tests.exe \
    "Data Source=127.0.0.1,$port;Initial Catalog=HostDb;User ID=loader;Password=secret;Encrypt=False" 1 1
