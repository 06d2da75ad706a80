#!/bin/bash
# Builds everything and runs all tests under Mono, inside a virtual display.
set -eo pipefail
cd "$(dirname "$0")/.."
dotnet build lanveRix.slnx -nologo -v q
gcc -shared -fPIC -O2 -o stubs/user32/libuser32.so stubs/user32/user32.c -lX11
export LD_LIBRARY_PATH="$PWD/stubs/user32${LD_LIBRARY_PATH:+:$LD_LIBRARY_PATH}"
runner="$(dotnet msbuild tests/lanveRix.Tests/lanveRix.Tests.vbproj -nologo -getProperty:Pkgxunit_runner_console)/tools/net48/xunit.console.exe"
. stubs/ftp/ftpserver.sh
ftp_start
trap ftp_stop EXIT
out="$(mktemp)"
set +e
xvfb-run -a -s "-noreset" mono "$runner" tests/lanveRix.Tests/bin/Debug/net48/lanveRix.Tests.dll -parallel none | tee "$out"
code=${PIPESTATUS[0]}
set -e
totals="$(grep -E '^=== TEST EXECUTION SUMMARY ===' -A5 "$out" | grep -oE 'Total: [0-9]+, Errors: [0-9]+, Failed: [0-9]+' | tail -1)"
total=$(echo "$totals" | sed -E 's/Total: ([0-9]+).*/\1/')
failed=$(echo "$totals" | sed -E 's/.*Failed: ([0-9]+)/\1/')
echo "$((${total:-0} - ${failed:-0})) passed, ${failed:-0} failed"
[ "$code" -eq 0 ] && [ "${total:-0}" -gt 0 ]
