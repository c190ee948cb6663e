#!/usr/bin/env bash
# Stand-in for the user's printer: installs Debian's CUPS with its PDF printer if missing, starts
# cupsd and makes the queue "PDF" the default printer, so that System.Drawing.Printing under Mono
# (which asks libcups for its printers) prints for real. Each printed page ends up as a PDF in
# /var/spool/cups-pdf/out (see cups-pdf.conf beside this file). Run as root; safe to run again.
set -u
here="$(cd "$(dirname "$0")" && pwd)"
if [ ! -x /usr/sbin/cupsd ] || [ ! -x /usr/lib/cups/backend/cups-pdf ] || ! command -v lpadmin >/dev/null; then
  apt-get update && DEBIAN_FRONTEND=noninteractive apt-get install -y --no-install-recommends \
    cups cups-client printer-driver-cups-pdf || exit 1
fi
cmp -s "$here/cups-pdf.conf" /etc/cups/cups-pdf.conf || cp "$here/cups-pdf.conf" /etc/cups/cups-pdf.conf || exit 1
mkdir -p -m 1777 /var/spool/cups-pdf/out || exit 1
if ! lpstat -r 2>/dev/null | grep -qx 'scheduler is running'; then
  /usr/sbin/cupsd || exit 1
  for _ in $(seq 50); do lpstat -r 2>/dev/null | grep -qx 'scheduler is running' && break; sleep 0.2; done
fi
lpstat -v PDF >/dev/null 2>&1 || lpadmin -p PDF -E -v cups-pdf:/ -P /usr/share/ppd/cups-pdf/CUPS-PDF_opt.ppd || exit 1
lpadmin -d PDF || exit 1
