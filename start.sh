#!/bin/bash
# Starts the SQL Server stand-in on 127.0.0.1:14330 with its sample data, then the loader under
# Mono with the host's three parameters (or with the parameters given to this script). The data
# file lives on between runs; delete it to start from the sample data again.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build stubs/SqlServer/SqlServer.vbproj -nologo -v q > /dev/null
dotnet build src/CorporateOrganizerOperationValue.vbproj -nologo -v q > /dev/null

data=${LOADER_DATA:-/tmp/corporate-organizer-data.xml}
[ -f "$data" ] || cp stubs/SqlServer/SampleData.xml "$data"
log=$(mktemp)
mono stubs/SqlServer/bin/Debug/net48/SqlServer.exe 14330 "$data" > "$log" 2>&1 &
server=$!
trap 'kill $server 2>/dev/null || true; rm -f "$log"' EXIT
for _ in $(seq 100); do grep -q Listening "$log" && break; sleep 0.1; done

if [ $# -eq 0 ]; then
    set -- "Data Source=127.0.0.1,14330;Initial Catalog=HostDb;User ID=loader;Password=secret;Encrypt=False" 1 1
fi
FONTCONFIG_FILE="$PWD/fonts.conf" mono src/bin/Debug/net48/CorporateOrganizerOperationValue.exe "$@"
