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
# Mono 6.8's test host now and then dies of a native SIGSEGV inside the runtime; when no test failed, a project
# whose host crashed is run once more on its own, and only that second run counts.
crashed=$(awk '/^Test run for /{d=$4} /Test host process crashed/{print d}' "$log" | sort -u)
if [ -n "$crashed" ] && ! grep -qE 'Failed: +[1-9]' "$log"; then
  rc=0
  for d in $crashed; do run "$(ls "${d%%/bin/*}"/*.*proj)" --filter "Category!=EmbeddedPython"; done
fi
run tests/RalvaVik.Tests/RalvaVik.Tests.csproj --filter "Category=EmbeddedPython"
# Counts per test run; a run whose host crashed is left out.
read -r passed failed < <(awk '/^Test run for /{n++} /Test host process crashed/{ab[n]=1}
  /(Passed|Failed)! +-/{match($0,/Passed: +[0-9]+/); p[n]=substr($0,RSTART+7)+0; match($0,/Failed: +[0-9]+/); f[n]=substr($0,RSTART+7)+0}
  END{for (k in p) if (!(k in ab)) {P+=p[k]; F+=f[k]} print P+0, F+0}' "$log")
echo "$passed passed, $failed failed"
[ "$rc" -eq 0 ] && [ "$failed" -eq 0 ]
