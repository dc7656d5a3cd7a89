#!/usr/bin/env bash
# Stand-in for a printer: a CUPS queue named PDF, the default one, that writes each job as a
# PDF file into the printing user's ~/PDF. Installs Debian's cups and printer-driver-cups-pdf
# where missing and starts the CUPS server.
set -e
if ! command -v cupsd >/dev/null || [ ! -e /usr/lib/cups/backend/cups-pdf ]; then
    apt-get update
    DEBIAN_FRONTEND=noninteractive apt-get install -y --no-install-recommends cups printer-driver-cups-pdf
fi
if ! lpstat -r 2>/dev/null | grep -q "is running"; then
    cupsd
    for _ in $(seq 1 50); do lpstat -r 2>/dev/null | grep -q "is running" && break; sleep 0.2; done
fi
# Raw: Mono hands over PostScript that cups-pdf turns into PDF itself, while the driver's filter
# chain in between blackens the white of images that carry transparency.
lpadmin -p PDF -E -v cups-pdf:/ -m raw 2>/dev/null
lpadmin -d PDF
lpstat -d
