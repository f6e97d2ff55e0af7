#!/bin/bash
# Puts the tool stand-in (stubs/Tool) on a pseudo-terminal at PORT, a fresh one for each opening of
# the port, as a tool on a serial adapter starts afresh: socat makes the pseudo-terminal and starts
# Tool.exe with the folder DATA once the program opens it; the next one is made ready meanwhile.
# Usage: tool.sh PORT DATA
port=$1
data=$(realpath "$2")
tool=$(dirname "$(realpath "$0")")/Tool/bin/Debug/net48/Tool.exe
opened=$(mktemp -u)
trap 'kill $(jobs -p) 2>/dev/null; rm -f "$opened" "$port"' EXIT
trap 'exit' TERM INT
while true; do
    rm -f "$opened"
    socat PTY,link="$port",raw,echo=0,wait-slave,pty-interval=0.05,unlink-close=0 SYSTEM:"touch $opened; exec mono $tool $data" &
    until [ -e "$opened" ]; do sleep 0.05; done
done
