#!/usr/bin/env bash
# Builds every part and runs all tests under Mono; ends with "N passed, N failed".
set -u
cd "$(dirname "$0")"
dotnet build CabineTRACK.sln -nologo -v q || exit 1
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
mkdir -p TestResults
MONO_IOMAP=all xvfb-run -a mono "$runner" tests/bin/Debug/net48/Tests.dll -noshadow -xml TestResults/results.xml
counts=$(grep -o '<assembly [^>]*>' TestResults/results.xml | head -n 1)
passed=$(echo "$counts" | sed -n 's/.* passed="\([0-9]*\)".*/\1/p')
failed=$(echo "$counts" | sed -n 's/.* failed="\([0-9]*\)".*/\1/p')
echo "${passed:-0} passed, ${failed:-0} failed"
[ -n "$passed" ] && [ "${failed:-1}" = "0" ]
