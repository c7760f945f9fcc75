#!/usr/bin/env bash
# Builds both libraries, the example and the tests, then runs the tests under Xvfb.
# Installs what is missing first: Debian's mono and Xvfb packages and gcc (for stubs/).
set -eu
cd "$(dirname "$0")"
missing=""
command -v mono >/dev/null || missing="$missing mono-complete"
command -v xvfb-run >/dev/null || missing="$missing xvfb xauth"
command -v gcc >/dev/null || missing="$missing gcc"
if [ -n "$missing" ]; then
  apt-get update -q && DEBIAN_FRONTEND=noninteractive apt-get install -y -q $missing
fi
dotnet build Example/Example.vbproj -c Release -nologo -v q
dotnet build Tests/Tests.vbproj -c Release -nologo -v q
packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
results=Tests/bin/Release/net48/results.xml
rm -f "$results"
status=0
MONO_IOMAP=all xvfb-run -a mono "$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
  Tests/bin/Release/net48/Tests.dll -parallel none -noshadow -xml "$results" || status=$?
passed=$(grep -o 'passed="[0-9]*"' "$results" 2>/dev/null | head -1 | tr -dc 0-9)
failed=$(grep -o 'failed="[0-9]*"' "$results" 2>/dev/null | head -1 | tr -dc 0-9)
echo "${passed:-0} passed, ${failed:-0} failed"
[ "$status" -eq 0 ] && [ -n "$passed" ] && [ "${failed:-1}" -eq 0 ]
