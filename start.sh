#!/usr/bin/env bash
# Starts EldaDor against the stand-in data server (stubs/RawFileServer): builds if needed, starts
# the stand-in, sets DataServer in EldaDor.ini beside the program, runs the program and stops the
# stand-in when the program closes. Usage: ./start.sh [address]   (default http://127.0.0.1:8765/)
set -e
cd "$(dirname "$0")"
address=${1:-http://127.0.0.1:8765/}
dotnet build -nologo -v q src/EldaDor.vbproj
dotnet build -nologo -v q stubs/RawFileServer.vbproj
mono stubs/bin/Debug/net48/RawFileServer.exe "$address" &
server=$!
trap 'kill $server' EXIT
for i in $(seq 50); do curl -s -o /dev/null "$address" && break; sleep 0.2; done
ini=src/bin/Debug/net48/EldaDor.ini
touch "$ini"
sed -i '/^DataServer=/d' "$ini"
echo "DataServer=$address" >> "$ini"
MONO_IOMAP=all mono src/bin/Debug/net48/EldaDor.exe
