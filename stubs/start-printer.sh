#!/usr/bin/env bash
# Stand-in for a printer: there is none on these machines. Starts CUPS (Debian's cups) and adds the PDF
# printer "PDF" of printer-driver-cups-pdf, which writes every print job as a PDF file (~/PDF, or
# /var/spool/cups-pdf/ for jobs of unknown users), and makes it the default. Installs nothing.
set -e
pgrep -x cupsd >/dev/null || /usr/sbin/cupsd
for i in $(seq 1 50); do lpstat -r 2>/dev/null | grep -q "is running" && break; sleep 0.2; done
lpstat -p PDF >/dev/null 2>&1 || lpadmin -p PDF -E -v cups-pdf:/ -P /usr/share/ppd/cups-pdf/CUPS-PDF_opt.ppd
lpadmin -d PDF
