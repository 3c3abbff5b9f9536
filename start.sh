#!/usr/bin/env bash
# Starts the program as a user runs it: built, in the working folder run/, under Mono, and under
# Xvfb where no display is set. Arguments are handed to the program (for example StartupCheck).
set -eu
cd "$(dirname "$0")"
dotnet build 001_DATACONNECTION/src/DATACONNECTION.csproj -nologo -v q -clp:ErrorsOnly
program="$PWD/001_DATACONNECTION/src/bin/Debug/net48/DataConnection12.exe"
mkdir -p run
cd run
# The program's own data file in place (the program rewrites it when a splicer brings newer
# initial values), at the fixed path the program reads: under Mono one file of that name here.
[ -f 'C:\Elnozo\12Series\DataConnection\definition.xml' ] ||
    cp "$(dirname "$program")/definition.xml" 'C:\Elnozo\12Series\DataConnection\definition.xml'
# Mono's registry kept here: HKLM's Common Startup, which the Upgrade tab reads, points at run/Startup.
export MONO_REGISTRY_PATH="$PWD/registry"
key="$MONO_REGISTRY_PATH/LocalMachine/software/microsoft/windows/currentversion/explorer/user shell folders"
mkdir -p "$key" Startup
printf '<values>\n<value name="Common Startup"\ntype="string">%s</value>\n</values>\n' "$PWD/Startup" >"$key/values.xml"
xvfb=""
[ -n "${DISPLAY:-}" ] || xvfb="xvfb-run -a -s -screen\ 0\ 1280x1024x24"
eval exec $xvfb mono "\"$program\"" '"$@"'
