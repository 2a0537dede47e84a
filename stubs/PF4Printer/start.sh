#!/usr/bin/env bash
# Starts the PF4 printer stand-in at the end of a pseudo-terminal: socat makes the device file
# <device> (default /tmp/pf4) and hands what is written to it to bin/PF4Printer, whose answers
# come back through it. The printer keeps its files and what it prints in <output folder>
# (default /tmp/pf4-out). Point a serial printer at it with Param=<device>,9600,n,8,1, a USB one
# with a line <vendor>:<product>=<device> under [USB] of Local/LocalIni/Workstation.INI.
set -eu
here="$(cd "$(dirname "$0")/../.." && pwd)"
device="${1:-/tmp/pf4}"; out="${2:-/tmp/pf4-out}"
mkdir -p "$out"
exec socat pty,raw,echo=0,link="$device" EXEC:"mono $here/bin/PF4Printer/PF4Printer.exe $out"
