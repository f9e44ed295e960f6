#!/usr/bin/env bash
# Stand-in for a printer (a device): Debian's CUPS with the cups-pdf backend as the default queue
# "PDF", so Print() writes each job as a PDF file into $PDF_OUT.
#   stubs/printer.sh start   installs CUPS if missing, starts the daemon, makes the queue
#   stubs/printer.sh stop    stops the daemon by its PID
# PDF_OUT (default /tmp/valrevia-pdf) is where the printed PDFs land.
set -e
OUT=${PDF_OUT:-/tmp/valrevia-pdf}
PIDFILE=/tmp/valrevia-cupsd.pid
case "$1" in
start)
  if ! command -v cupsd >/dev/null && [ ! -x /usr/sbin/cupsd ]; then
    apt-get install -y --no-install-recommends cups-daemon cups-client printer-driver-cups-pdf poppler-utils ghostscript
  fi
  mkdir -p "$OUT"
  sed -i "s|^#\?Out .*|Out $OUT|" /etc/cups/cups-pdf.conf
  if ! lpstat -r 2>/dev/null | grep -qx "scheduler is running"; then
    /usr/sbin/cupsd -f >/dev/null 2>&1 & echo $! > "$PIDFILE"
    until lpstat -r 2>/dev/null | grep -qx "scheduler is running"; do sleep 0.1; done
  fi
  lpadmin -p PDF -E -v cups-pdf:/ -m lsb/usr/cups-pdf/CUPS-PDF_opt.ppd 2>/dev/null
  lpadmin -d PDF
  echo "printer PDF ready, its PDFs land in $OUT" ;;
stop)
  [ -f "$PIDFILE" ] && kill "$(cat "$PIDFILE")" 2>/dev/null; rm -f "$PIDFILE" ;;
*) echo "usage: $0 start|stop" >&2; exit 2 ;;
esac
