#!/bin/sh
# Starts CUPS with a PDF printer (Debian's cups-pdf) as the default queue, so that a game's
# Print button (GameBaseForm.PrintForm) prints through PrintDialog/PrintDocument into a PDF file
# in the printing user's ~/PDF (root: /root/PDF). Needs: apt-get install -y cups printer-driver-cups-pdf
pgrep -x cupsd >/dev/null || cupsd
i=0
until lpstat -r 2>/dev/null | grep -q "is running" || [ $i -ge 20 ]; do sleep 0.5; i=$((i+1)); done
lpstat -p PDF >/dev/null 2>&1 || lpadmin -p PDF -v cups-pdf:/ -E -P /usr/share/ppd/cups-pdf/CUPS-PDF_opt.ppd
lpadmin -d PDF
