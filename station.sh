#!/bin/bash
# Builds the station program and the stand-in tag, starts pcscd (with vsmartcard's virtual
# reader) and, where no display is set, Xvfb on :99, then
#   bash station.sh test    builds and runs the tests;
#   bash station.sh start   starts the stand-in tag, unless it runs, and then the program.
set -e
cd "$(dirname "$0")"
if [ -z "$DISPLAY" ]; then
    export DISPLAY=:99
    pgrep -x Xvfb >/dev/null || { Xvfb :99 -screen 0 1280x1024x24 >/dev/null 2>&1 & sleep 2; }
fi
pgrep -x pcscd >/dev/null || { pcscd; sleep 2; }
case "$1" in
    test)
        # The tests put the stand-in tag on the reader and take it off themselves.
        pkill -f TagStandIn.exe || true
        dotnet test tests ;;
    start)
        dotnet build src -v q -nologo
        dotnet build stubs -v q -nologo
        pgrep -f TagStandIn.exe >/dev/null || { mono stubs/bin/Debug/net48/TagStandIn.exe & sleep 2; }
        exec mono src/bin/Debug/net48/MiFareCardProgramming.exe ;;
    *)
        echo "usage: bash station.sh test|start" >&2; exit 2 ;;
esac
