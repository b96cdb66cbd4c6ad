#!/usr/bin/env bash
# Stand-in for the serial barcode scanner, a device that is not rebuilt: a pty pair made with
# socat, one end linked as DIR/COM<PORT>, where TalviNor opens "COM" & SCANNER from its working
# folder. Each line typed or piped in here goes to the port ended by a carriage return.
# Usage: scanner.sh DIR PORT
exec socat -u STDIN "PTY,link=$1/COM$2,raw,echo=0,cr"
