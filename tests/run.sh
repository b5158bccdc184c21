#!/usr/bin/env bash
# Builds every part (the tests' project pulls in the library, the update manager and the stand-ins;
# the example is built beside it) and runs all tests under Mono with xunit's console runner, on a
# virtual display when there is none, in a UTF-8 locale (so Encoding.Default is not the Windows code
# page that the packets use). Ends with the line "N passed, N failed".
set -uo pipefail
cd "$(dirname "$0")"
dotnet build ../001_lorravik/example/Example.vbproj -nologo -v q -clp:NoSummary || exit 1
dotnet build Tests.vbproj -nologo -v q -clp:NoSummary || exit 1
export LANG=C.UTF-8 MONO_IOMAP=all PATH="$PWD/../stubs/explorer:$PATH"
cd bin/Debug/net48
display=(); [ -n "${DISPLAY:-}" ] || display=(xvfb-run -a)
"${display[@]}" mono xunit.console.exe Tests.dll 2>&1 | tee xunit.log
status=${PIPESTATUS[0]}
summary=$(grep -Eo 'Total: [0-9]+, Errors: [0-9]+, Failed: [0-9]+, Skipped: [0-9]+' xunit.log | tail -1 | grep -Eo '[0-9]+' | tr '\n' ' ')
read -r total errors failed skipped <<< "${summary:-0 1 0 0}"
echo "$((total - errors - failed - skipped)) passed, $((errors + failed)) failed"
exit "$status"
