#!/bin/bash
# Builds the site, starts it, runs the tests of tests/ against it and stops it again.
cd "$(dirname "$0")"
dotnet build src/App.vbproj -nologo -v q || exit 1
setsid ./start.sh > start.log 2>&1 &
trap "kill -- -$!" EXIT
for i in $(seq 120); do
    curl -sf -o /dev/null "http://127.0.0.1:8080/EMR/DynamicPageSummary.aspx?VisitNo=0" && break
    sleep 1
done
dotnet build tests/Tests.vbproj -nologo -v q || exit 1
mono "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" tests/bin/Debug/net48/Tests.dll
