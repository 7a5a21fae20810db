#!/bin/sh
# Stands in for the Astrometry.net local server for Windows (ansvr), a Cygwin install that the
# program's Astrometry.net solver finds under the local application data folder as
# cygwin_ansvr/bin/bash.exe, pipes its solve-field command into and reads the index folder of.
# Here that bash is Debian's bash, running Debian's solve-field (package astrometry.net) with the
# astrometry-data-tycho2 index files. Run it for the user that runs the program.
set -e
D="${XDG_DATA_HOME:-$HOME/.local/share}/cygwin_ansvr"
mkdir -p "$D/bin" "$D/usr/share/astrometry"
ln -sf /bin/bash "$D/bin/bash.exe"
ln -sfn /usr/share/astrometry "$D/usr/share/astrometry/data"
