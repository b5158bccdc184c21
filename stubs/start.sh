#!/usr/bin/env bash
# Starts the stand-in server, then the update manager (`bash stubs/start.sh`) or the library's
# example (`bash stubs/start.sh example [user password app-code folder]`), with what they need on
# this machine; the update manager on a virtual display when there is none.
set -euo pipefail
root=$(cd "$(dirname "$0")/.." && pwd)
export LANG=C.UTF-8 MONO_IOMAP=all PATH="$root/stubs/explorer:$PATH"
dotnet build "$root/stubs/Server/Server.vbproj" -nologo -v q -clp:NoSummary
(cd "$root/stubs/Server/bin/Debug/net48" && exec mono StandInServer.exe) &
server=$!
trap 'kill $server' EXIT
sleep 2
if [ "${1:-}" = example ]; then
  dotnet build "$root/001_lorravik/example/Example.vbproj" -nologo -v q -clp:NoSummary
  mono "$root/001_lorravik/example/bin/Debug/net48/Example.exe" "${@:2}"
else
  dotnet build "$root/002_CumulusUpdateManager/src/CumulusUpdateManager.vbproj" -nologo -v q -clp:NoSummary
  display=(); [ -n "${DISPLAY:-}" ] || display=(xvfb-run -a)
  cd "$root/002_CumulusUpdateManager/src/bin/Debug/net48"
  "${display[@]}" mono CumulusUpdateManager.exe
fi
