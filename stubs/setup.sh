#!/usr/bin/env bash
# Sets up this machine's stand-ins for what a Windows machine with a label printer has (idempotent):
# Mono, Xvfb and a CJK font; CUPS as the print spooler, with the queue LabelPrinter on the
# labelfile backend (stubs/cups), whose jobs land in $LABEL_PRINTER_OUTPUT; and the winspool
# stand-in, stubs/winspool/libwinspool.Drv.so.
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
out=${LABEL_PRINTER_OUTPUT:-/tmp/labelprinter/LabelPrinter.prn}
packages="mono-complete cups-daemon cups-client libcups2-dev gcc xvfb xauth fonts-wqy-zenhei"
if ! dpkg -s $packages >/dev/null 2>&1; then
    apt-get update -qq
    DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $packages >/dev/null
fi
install -m 755 "$here/cups/labelfile" "$(cups-config --serverbin)/backend/labelfile"
mkdir -p "$(dirname "$out")"
chmod 777 "$(dirname "$out")"
lpstat -r 2>/dev/null | grep -q "is running" || cupsd
for _ in $(seq 50); do lpstat -r 2>/dev/null | grep -q "is running" && break; sleep 0.2; done
lpadmin -p LabelPrinter -E -v "labelfile:$out"
gcc -shared -fPIC -o "$here/winspool/libwinspool.Drv.so" "$here/winspool/winspool.c" -lcups
echo "LabelPrinter ready; its jobs land in $out"
