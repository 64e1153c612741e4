#!/usr/bin/env bash
# Starts the Conector window with all it needs from stubs/ (Windows host stand-in, service stand-in,
# schemas, PDFView, Xvfb when there is no DISPLAY).
source "$(dirname "$0")/env.sh"
exec mono src/bin/Debug/net48/ZendaRia.exe "$@"
