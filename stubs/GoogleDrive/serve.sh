#!/bin/sh
# Stands in for the Google Drive folders that Tools > Download UCAC4 catalog > From Google Drive and
# Help > Download Tutorial > From Google Drive link to: Python's http.server (Debian python3) serving a folder
# on 127.0.0.1, so /drive/folders/<folder id> lists the folder's files for download.
# Usage: serve.sh PORT [FOLDER]   (FOLDER defaults to files/ beside this script)
# The program reaches it through the setting GoogleDriveServer = http://127.0.0.1:PORT (PhoransoSettings.xml).
exec /usr/bin/python3 -m http.server "$1" --bind 127.0.0.1 --directory "${2:-$(dirname "$0")/files}"
