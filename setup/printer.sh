#!/usr/bin/env bash
# Printer stand-in for 004_GDrvWinPrinter and the reports: a CUPS queue (default G7PDF) on Debian's cups-pdf
# backend, which turns every page printed to it into a PDF file in the output folder (default
# /var/spool/cups-pdf/G7PDF; read it with pdftotext). Starts cupsd when it is not running.
# Needs root and the Debian packages cups, printer-driver-cups-pdf (and poppler-utils to read).
set -eu
queue="${1:-G7PDF}"
out="${2:-/var/spool/cups-pdf/$queue}"
up() { lpstat -r 2>/dev/null | grep -qx "scheduler is running"; }
up || { cupsd; for i in $(seq 20); do up && break; sleep 0.5; done; }
mkdir -p "$out"
# cups-pdf reads /etc/cups/cups-pdf-<name>.conf for a device URI cups-pdf:/<name>.
echo "Out $out" > "/etc/cups/cups-pdf-$queue.conf"
lpadmin -p "$queue" -E -v "cups-pdf:/$queue" -P /usr/share/ppd/cups-pdf/CUPS-PDF_opt.ppd 2>&1 | grep -v deprecated || true
# The system's default printer, where the reports are printed.
lpadmin -d "$queue"
echo "printer $queue: output in $out"
