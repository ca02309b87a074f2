#!/usr/bin/env bash
# Stand-in for TOOL ALL IN ONE starting its updater (the tool is not in this repository): builds, lays out a folder
# as the tool leaves it, serves the stand-in tool from a static file server on 127.0.0.1 and starts the updater under Mono.
set -eu
cd "$(dirname "$0")/.."
port=${PORT:-8765}
dotnet build src -nologo -v q
dotnet build stubs/TOOL_ALL_IN_ONE -nologo -v q
folder=$(mktemp -d)
cp src/bin/Debug/net48/* "$folder"
sed -i "s|<value>.*</value>|<value>http://127.0.0.1:$port/TOOL_ALL_IN_ONE.exe</value>|" "$folder/UpdaterTOOLALLINONE.exe.config"
echo old > "$folder/TOOL_ALL_IN_ONE.exe"
touch "$folder/Version.updater"
python3 -m http.server "$port" --bind 127.0.0.1 --directory stubs/TOOL_ALL_IN_ONE/bin/Debug/net48 >/dev/null 2>&1 &
trap "kill $!" EXIT
sleep 1
(cd "$folder" && MONO_IOMAP=all mono UpdaterTOOLALLINONE.exe)
echo "The updater has ended. Its folder, $folder, now holds:"
ls "$folder"
