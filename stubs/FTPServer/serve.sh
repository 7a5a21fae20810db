#!/bin/sh
# Stands in for the FTP server that serves the UCAC4 catalogue (/UCAC4/u4b/z001..z900, /UCAC4/u4i) and the
# tutorials (/Tutorials) to Tools > Download UCAC4 catalog > From FTP Server and Help > Download Tutorial >
# From FTP server: Debian's pyftpdlib (package python3-pyftpdlib) serving a folder on 127.0.0.1, read-only,
# with the account the download windows log in with.
# Usage: serve.sh PORT [FOLDER]   (FOLDER defaults to files/ beside this script: a sample catalogue of one zone,
# z451, and u4i/u4index.unf holding only its entry (start 0, 3 stars), which the program downloads but does not read)
# The program reaches it through the setting DownloadFTPServer = ftp://127.0.0.1:PORT (PhoransoSettings.xml).
exec /usr/bin/python3 -m pyftpdlib -i 127.0.0.1 -p "$1" -d "${2:-$(dirname "$0")/files}" -u "mirroruser@mirroruser" -P "YOUR_FTP_PASSWORD"
