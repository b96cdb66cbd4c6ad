#!/usr/bin/env bash
# Builds and starts TalviNor with the stand-ins from stubs/: the PLC on 127.0.0.1 port 102 and the
# scanner linked as COM3 in the program's folder. Each line typed here is scanned; Ctrl-D ends.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build src/TalviNor.vbproj
dotnet build stubs/plc/Plc.vbproj
shim=$PWD/stubs/scanner/tiocm.so
gcc -shared -fPIC -o "$shim" stubs/scanner/tiocm.c -ldl
mkdir -p /tmp/TalviNor/MES/Processed # the MES folder that Config.xml names
out=$PWD/src/bin/Debug/net48
rm -f "$out/COM3"
trap 'kill $(jobs -p) 2>/dev/null' EXIT
mono stubs/plc/bin/Debug/net48/Plc.exe &
(while [ ! -e "$out/COM3" ]; do sleep 0.1; done
 cd "$out" && MONO_IOMAP=all LD_PRELOAD="$shim" exec mono TalviNor.exe) &
stubs/scanner/scanner.sh "$out" 3
