#!/usr/bin/python3
# Stands in for NASA SkyView's image service (skyview.gsfc.nasa.gov/cgi-bin/images), from which the ID card
# window's "Load DSS image" button downloads a Digitized Sky Survey image, reached through the setting
# SkyViewServer (PhoransoSettings.xml), e.g. http://localhost:PORT.
# /cgi-bin/images?Survey=...&position=RA,DEC&Return=FITS&Projection=Tan&Rotation=R&Size=DEG&Pixels=N&Catalog=...
# answers a 16-bit FITS image, N x N pixels of DEG degrees, TAN projection centred on RA, DEC (degrees), rotated
# by R degrees, with its WCS (CRVAL, CRPIX, CD matrix) in the header: the stars that Debian's query-starkd
# (package astrometry.net) finds in a Tycho-2 index file (package astrometry-data-tycho2-*), drawn as Gaussians
# whose brightness follows the Tycho VT magnitude (compressed, as on a plate), on a flat background with a little noise.
# Usage: serve.py PORT [INDEX_FILE]
import math, random, struct, subprocess, sys
from http.server import BaseHTTPRequestHandler, HTTPServer
from urllib.parse import urlparse, parse_qs

INDEX = sys.argv[2] if len(sys.argv) > 2 else "/usr/share/astrometry/index-tycho2-10.littleendian.fits"

def card(key, value):
    if isinstance(value, float):
        value = "%.15G" % value
    elif isinstance(value, str) and value.startswith("'"):
        value = value.ljust(20)
    return (key.ljust(8) + ("= " + value.rjust(20) if value is not None else "")).ljust(80)

def image(ra0, dec0, size, n, rot):
    s = size / n
    c, sn = math.cos(math.radians(rot)), math.sin(math.radians(rot))
    cd = (-s * c, -s * sn, -s * sn, s * c)     # CDELT1 = -s, CDELT2 = s, turned by rot
    det = cd[0] * cd[3] - cd[1] * cd[2]
    crpix = (n + 1) / 2.0
    out = subprocess.run(["query-starkd", "-T", "-r", str(ra0), "-d", str(dec0), "-R", str(size * 0.75), INDEX],
                         capture_output=True, text=True, check=True).stdout
    a0, d0 = math.radians(ra0), math.radians(dec0)
    pix = [300.0] * (n * n)
    sigma = max(1.5, 3.0 / 2.3548 / 3600 / s)    # 3" FWHM star images on the plate, at least 3.5 pixels
    stars = [[float(v) for v in ln.split(",")] for ln in out.splitlines() if not ln.startswith("#") and ln.count(",") == 2]
    brightest = min([m for _, _, m in stars] or [0])
    for ra, dec, mag in stars:
        a, d = math.radians(ra), math.radians(dec)
        den = math.sin(d) * math.sin(d0) + math.cos(d) * math.cos(d0) * math.cos(a - a0)
        xi = math.degrees(math.cos(d) * math.sin(a - a0) / den)
        eta = math.degrees((math.cos(d0) * math.sin(d) - math.sin(d0) * math.cos(d) * math.cos(a - a0)) / den)
        x = crpix + (cd[3] * xi - cd[1] * eta) / det
        y = crpix + (-cd[2] * xi + cd[0] * eta) / det
        if not (1 <= x <= n and 1 <= y <= n):
            continue
        peak = 28000.0 * 10 ** (-0.2 * (mag - brightest))    # a plate's response: compressed, the brightest star at the top
        r = int(4 * sigma) + 1
        for j in range(max(1, int(y) - r), min(n, int(y) + r) + 1):
            for i in range(max(1, int(x) - r), min(n, int(x) + r) + 1):
                pix[(j - 1) * n + i - 1] += peak * math.exp(-((i - x) ** 2 + (j - y) ** 2) / (2 * sigma * sigma))
    rnd = random.Random(1)
    noise = [rnd.randint(-5, 5) for _ in range(4096)]
    data = struct.pack(">%dh" % (n * n), *(min(32767, int(v) + noise[k % 4096]) for k, v in enumerate(pix)))
    hdr = [card("SIMPLE", "T"), card("BITPIX", "16"), card("NAXIS", "2"), card("NAXIS1", str(n)), card("NAXIS2", str(n)),
           card("CTYPE1", "'RA---TAN'"), card("CTYPE2", "'DEC--TAN'"), card("EQUINOX", "2000.0"),
           card("CRVAL1", ra0), card("CRVAL2", dec0), card("CRPIX1", crpix), card("CRPIX2", crpix),
           card("CD1_1", cd[0]), card("CD1_2", cd[1]), card("CD2_1", cd[2]), card("CD2_2", cd[3]),
           card("SURVEY", "'DSS'"), card("END", None)]
    h = "".join(hdr).encode("ascii")
    return h + b" " * (-len(h) % 2880) + data + b"\0" * (-len(data) % 2880)

class Handler(BaseHTTPRequestHandler):
    def do_GET(self):
        url = urlparse(self.path)
        q = {k.lower(): v[0] for k, v in parse_qs(url.query).items()}
        try:
            if url.path.rstrip("/") != "/cgi-bin/images":
                raise LookupError("not found")
            ra, dec = (float(v) for v in q["position"].split(","))
            body = image(ra, dec, float(q.get("size", "0.25")), int(q.get("pixels", "300")), float(q.get("rotation", "0")))
            code, ctype = 200, "application/fits"
        except LookupError as ex:
            code, ctype, body = 404, "text/plain", ("%s\n" % ex).encode()
        except Exception as ex:
            code, ctype, body = 400, "text/plain", ("Error: %s\n" % ex).encode()
        self.send_response(code)
        self.send_header("Content-Type", ctype)
        self.send_header("Content-Length", str(len(body)))
        self.end_headers()
        self.wfile.write(body)

    def log_message(self, *args):
        pass

HTTPServer(("127.0.0.1", int(sys.argv[1])), Handler).serve_forever()
