#!/usr/bin/env bash
# Builds Solution.slnx and runs all its test projects under Mono (Xvfb for the WinForms ones);
# prints one closing line "N passed, N failed".
set -uo pipefail
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
dotnet build Solution.slnx -nologo -v q || exit 1
log=$(mktemp)
xvfb-run -a -s "-screen 0 1280x1024x24" dotnet test Solution.slnx --no-build -nologo -m:1 2>&1 | tee "$log"
rc=${PIPESTATUS[0]}
passed=$(grep -oE 'Passed: +[0-9]+' "$log" | awk '{s+=$2} END {print s+0}')
failed=$(grep -oE 'Failed: +[0-9]+' "$log" | awk '{s+=$2} END {print s+0}')
echo "$passed passed, $failed failed"
[ "$rc" -eq 0 ] && [ "$failed" -eq 0 ]
