#!/bin/bash
# Starts MED_Datalogger with its stand-ins: a display (Xvfb on :99 unless DISPLAY is set), the
# tool stand-in on /dev/ttyUSB0 with its memory in a copy of DATA (default: the example M tool in
# stubs/Tool/example), CUPS with the PDF printer (prints land in ~/PDF), and the browser stand-in.
# The program runs in the working folder WORK (default: ./work), where medlog.sqlite is kept.
# Usage: ./start.sh [DATA] [WORK]
cd "$(dirname "$0")" || exit 1
root=$(pwd)
data=${1:-$root/stubs/Tool/example}
work=$(mkdir -p "${2:-work}" && cd "${2:-work}" && pwd)
bash install.sh || exit 1
dotnet build MED_Datalogger.slnx -v quiet -nologo || exit 1
source stubs/environment.sh || exit 1
[ -d "$work/tool" ] || cp -r "$data" "$work/tool"
bash stubs/tool.sh /dev/ttyUSB0 "$work/tool" &
tool=$!
trap 'kill $tool' EXIT
cp stubs/iexplore/bin/Debug/net48/iexplore.exe "$work/"
cd "$work" || exit 1
mono "$root/src/bin/Debug/net48/WindowsApplication1.exe"
# A language switch restarts the program as a new process; wait for it too.
while pgrep -f "WindowsApplication1.exe" >/dev/null; do sleep 1; done
