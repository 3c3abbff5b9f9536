#!/usr/bin/env bash
# Builds everything and runs all tests under Mono (and Xvfb where no display is set).
# Ends with a line "N passed, N failed".
set -u
cd "$(dirname "$0")"
dotnet build DataConnection.slnx -nologo -v q -clp:ErrorsOnly || { echo "0 passed, 1 failed"; exit 1; }
# The build copies the runner beside the tests (see DataConnection.Tests.csproj).
runner=tests/DataConnection.Tests/bin/Debug/net48/xunit.console.exe
xvfb=""
[ -n "${DISPLAY:-}" ] || xvfb="xvfb-run -a -s -screen\ 0\ 1280x1024x24"
out=$(mktemp)
# Mono 6.8 now and then dies in its own finalizer thread (a native double free) and may then hang
# in its crash reporter: each run is cut off after 15 minutes, and a run that ends without its
# summary is started again, three runs at most.
export MONO_CRASH_NOFILE=1
for attempt in 1 2 3; do
    eval $xvfb timeout -s KILL 900 mono "\"$runner\"" tests/DataConnection.Tests/bin/Debug/net48/DataConnection.Tests.dll \
        tests/Part.Tests/bin/Debug/net48/Part.Tests.dll -parallel none -noappdomain >"$out" 2>&1
    cat "$out"
    grep -q "GRAND TOTAL:" "$out" && break
    echo "test run $attempt ended without its summary"
done
read -r total errors failed skipped < <(awk '/GRAND TOTAL:/ {print $3, $4, $5, $6}' "$out")
rm -f "$out"
if [ -z "${total:-}" ]; then echo "0 passed, 1 failed"; exit 1; fi
failed=$((failed + errors))
echo "$((total - failed - skipped)) passed, $failed failed"
[ "$failed" -eq 0 ]
