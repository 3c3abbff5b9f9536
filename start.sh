#!/usr/bin/env bash
# Starts the program as a user runs it: built, in the working folder run/, under Mono, and under
# Xvfb where no display is set. Arguments are handed to the program (for example StartupCheck).
set -eu
cd "$(dirname "$0")"
dotnet build 001_DATACONNECTION/src/DATACONNECTION.csproj -nologo -v q -clp:ErrorsOnly
dotnet build stubs/UpdateServer/UpdateServer.csproj -nologo -v q -clp:ErrorsOnly
program="$PWD/001_DATACONNECTION/src/bin/Debug/net48/DataConnection12.exe"
server="$PWD/stubs/UpdateServer/bin/Debug/net48/UpdateServer.exe"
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
# The update server stand-in on a free loopback port, stopped when the program ends. It serves
# run/UpdateServer.txt, read at every request (edit it to serve a newer firmware or program), and
# fsmdc.ini's Server key names it.
[ -f UpdateServer.txt ] || cp "$(dirname "$server")/UpdateServer.txt" .
mono "$server" 0 UpdateServer.txt >UpdateServer.log &
trap "kill $!" EXIT
for _ in $(seq 50); do grep -q listening UpdateServer.log && break; sleep 0.2; done
ini='C:\Elnozo\12Series\DataConnection\fsmdc.ini'
touch "$ini"
awk -v key="Server=$(sed -n 's|listening on \(http://[0-9.:]*\)/|\1|p' UpdateServer.log)" '
    { sub(/\r$/, "") }
    /^\[/ { fsmdc = tolower($0) == "[fsmdc]" }
    !(fsmdc && tolower($0) ~ /^server *=/) { print }
    tolower($0) == "[fsmdc]" { print key; found = 1 }
    END { if (!found) print "[fsmdc]\n" key }' "$ini" >"$ini.new" && mv "$ini.new" "$ini"
xvfb=""
[ -n "${DISPLAY:-}" ] || xvfb="xvfb-run -a -s -screen\ 0\ 1280x1024x24"
eval $xvfb mono "\"$program\"" '"$@"'
