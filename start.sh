#!/usr/bin/env bash
# Starts the program as a user runs it: built, in the working folder run/, under Mono, and under
# Xvfb where no display is set. Arguments are handed to the program (for example StartupCheck).
set -eu
cd "$(dirname "$0")"
dotnet build 001_DATACONNECTION/src/DATACONNECTION.csproj -nologo -v q -clp:ErrorsOnly
program="$PWD/001_DATACONNECTION/src/bin/Debug/net48/DataConnection12.exe"
mkdir -p run
cd run
xvfb=""
[ -n "${DISPLAY:-}" ] || xvfb="xvfb-run -a -s -screen\ 0\ 1280x1024x24"
eval exec $xvfb mono "\"$program\"" '"$@"'
