#!/usr/bin/python3
# Stands in for the Gaia DR3 TAP service (gaia.aip.de/tap) that the program's Gaia check and WCSAutoSolver's
# catalogue query reach through the setting GaiaDR3Server (PhoransoSettings.xml), e.g. http://localhost:PORT/tap.
# /tap/availability answers the VOSI availability document; /tap/sync answers an ADQL cone query
#   SELECT TOP n ra, dec, phot_g_mean_mag FROM gaiadr3.gaia_source
#   WHERE 1=CONTAINS(POINT('ICRS',ra,dec),CIRCLE('ICRS',ra0,dec0,radius)) ORDER BY phot_g_mean_mag
# with a VOTable of the stars that Debian's query-starkd (package astrometry.net) finds in a Tycho-2 index file
# (package astrometry-data-tycho2-*); the Tycho VT magnitude stands in for phot_g_mean_mag.
# Usage: serve.py PORT [INDEX_FILE]
import re, subprocess, sys
from http.server import BaseHTTPRequestHandler, HTTPServer
from urllib.parse import urlparse, parse_qs

INDEX = sys.argv[2] if len(sys.argv) > 2 else "/usr/share/astrometry/index-tycho2-10.littleendian.fits"
NUM = r"\s*([-+]?[0-9.]+(?:[eE][-+]?[0-9]+)?)\s*"

def cone(query):
    """TOP n and the circle's centre and radius (deg) of an ADQL cone query."""
    m = re.search(r"CIRCLE\s*\(\s*'ICRS'\s*," + NUM + "," + NUM + "," + NUM + r"\)", query, re.I)
    if not m:
        raise ValueError("only cone queries (CONTAINS ... CIRCLE) are served")
    top = re.search(r"\bTOP\s+(\d+)", query, re.I)
    return (int(top.group(1)) if top else None,) + tuple(float(v) for v in m.groups())

def votable(top, ra, dec, radius):
    out = subprocess.run(["query-starkd", "-T", "-r", str(ra), "-d", str(dec), "-R", str(radius), INDEX],
                         capture_output=True, text=True, check=True).stdout
    rows = [ln.split(",") for ln in out.splitlines() if not ln.startswith("#") and ln.count(",") == 2]
    rows = sorted(rows, key=lambda r: float(r[2]))[:top]
    trs = "".join("<TR><TD>%s</TD><TD>%s</TD><TD>%s</TD></TR>\n" % tuple(v.strip() for v in r) for r in rows)
    return ('<?xml version="1.0" encoding="UTF-8"?>\n<VOTABLE version="1.3" xmlns="http://www.ivoa.net/xml/VOTable/v1.3">'
            '<RESOURCE type="results"><TABLE>\n<FIELD name="ra" datatype="double" unit="deg"/>'
            '<FIELD name="dec" datatype="double" unit="deg"/><FIELD name="phot_g_mean_mag" datatype="float" unit="mag"/>\n'
            '<DATA><TABLEDATA>\n' + trs + '</TABLEDATA></DATA></TABLE></RESOURCE></VOTABLE>\n')

class Handler(BaseHTTPRequestHandler):
    def answer(self, params):
        path = urlparse(self.path).path.rstrip("/")
        try:
            if path.endswith("/tap/availability"):
                code, body = 200, ('<?xml version="1.0" encoding="UTF-8"?>\n<vosi:availability xmlns:vosi='
                                   '"http://www.ivoa.net/xml/VOSIAvailability/v1.0"><vosi:available>true</vosi:available>'
                                   '</vosi:availability>\n')
            elif path.endswith("/tap/sync"):
                params = {k.upper(): v[0] for k, v in params.items()}
                code, body = 200, votable(*cone(params.get("QUERY", "")))
            else:
                code, body = 404, "not found\n"
        except Exception as ex:
            code, body = 400, "Error: %s\n" % ex
        data = body.encode()
        self.send_response(code)
        self.send_header("Content-Type", "text/xml" if code == 200 else "text/plain")
        self.send_header("Content-Length", str(len(data)))
        self.end_headers()
        self.wfile.write(data)

    def do_GET(self):
        self.answer(parse_qs(urlparse(self.path).query))

    def do_POST(self):
        length = int(self.headers.get("Content-Length", 0))
        self.answer(parse_qs(self.rfile.read(length).decode()))

HTTPServer(("localhost", int(sys.argv[1])), Handler).serve_forever()
