#!/bin/bash
# Builds BraviRia, its stand-ins and its tests, and runs the tests under Mono on a virtual display.
set -u
cd "$(dirname "$0")/.."
dotnet build BraviRia.slnx -nologo -v q || exit 1
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
export MONO_IOMAP=all
out=$(mktemp)
if [ -z "${DISPLAY:-}" ]; then display=(xvfb-run -a); else display=(); fi
"${display[@]}" mono "$runner" tests/bin/Debug/net48/BraviRia.Tests.dll -noshadow | tee "$out"
rc=${PIPESTATUS[0]}
summary=$(grep -o 'Total: [0-9]*, Errors: [0-9]*, Failed: [0-9]*' "$out" | tail -1)
read -r total errors failed <<<"$(echo "$summary" | grep -o '[0-9]\+' | tr '\n' ' ')"
echo "${total:-0} total"
echo "$(( ${total:-0} - ${failed:-0} - ${errors:-0} )) passed, $(( ${failed:-0} + ${errors:-0} )) failed"
exit $rc
