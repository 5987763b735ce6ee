#!/usr/bin/env bash
# Builds Solution.slnx and runs all its test projects under Mono (Xvfb for the WinForms ones), one project at a
# time; the agents' embedded-Python tests run in a process of their own (pythonnet is started once per process).
# Prints one closing line "N passed, N failed".
set -uo pipefail
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
export PYTHONNET_PYDLL=${PYTHONNET_PYDLL:-/usr/lib/$(dpkg-architecture -qDEB_HOST_MULTIARCH)/libpython3.11.so.1.0}
export PYTHONHOME=${PYTHONHOME:-/usr}
dotnet build Solution.slnx -nologo -v q || exit 1
log=$(mktemp)
rc=0
run() { xvfb-run -a -s "-screen 0 1280x1024x24" dotnet test "$@" --no-build -nologo --blame-hang-timeout 10m 2>&1 | tee -a "$log"; [ "${PIPESTATUS[0]}" -eq 0 ] || rc=1; }
run Solution.slnx -m:1 --filter "Category!=EmbeddedPython"
run tests/RalvaVik.Tests/RalvaVik.Tests.csproj --filter "Category=EmbeddedPython"
passed=$(grep -oE 'Passed: +[0-9]+' "$log" | awk '{s+=$2} END {print s+0}')
failed=$(grep -oE 'Failed: +[0-9]+' "$log" | awk '{s+=$2} END {print s+0}')
echo "$passed passed, $failed failed"
[ "$rc" -eq 0 ] && [ "$failed" -eq 0 ]
