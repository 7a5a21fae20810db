// Stands in for MyFITS.WCSAutoSolver: plate-solves an image against a star catalogue given as a VOTable (e.g. a
// Gaia DR3 query): image stars and catalogue stars (gnomonic projection about the catalogue centre) are matched
// under scale, rotation and mirror, and a TAN solution is fitted to the matches by least squares.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Xml.Linq;

namespace MyFITS
{
    public class WCSAutoSolver
    {
        readonly FITSImage image;
        readonly int nStars, maxCatalogue;
        readonly string votable, raCol, decCol, magCol;
        readonly StringBuilder log = new StringBuilder();

        public bool Solved { get; private set; }
        public string Status_Log { get { return log.ToString(); } }
        public WorldCoordinateSolution WCS_Solution { get; private set; } = new WorldCoordinateSolution();

        /// <summary>
        /// image: the image to solve; nStars: how many of its brightest stars to match; votable: the catalogue, with the
        /// columns raCol, decCol (deg) and magCol; maxCatalogue: how many of its brightest stars to use. The other
        /// arguments are accepted for the callers' form.
        /// </summary>
        public WCSAutoSolver(int hdu, int nStars, FITSImage image, bool[,] allowedPixels, double saturation, bool removeHotPixels,
            int kernelRadius, int maxMag, string votable, string catalogue, string raCol, string decCol, string magCol, int maxCatalogue)
        {
            this.image = image; this.nStars = nStars; this.votable = votable; this.maxCatalogue = maxCatalogue;
            this.raCol = raCol; this.decCol = decCol; this.magCol = magCol;
        }

        /// <summary>
        /// Solves with a scale between scaleLow and scaleHigh (arcsec/pixel); at least nMatchesStop stars must agree
        /// within 2 pixels. Runs to the end before returning; Solved, WCS_Solution and Status_Log tell the result.
        /// </summary>
        public void SolveAsync(double scaleInit, double scaleLow, double scaleHigh, double rotInit, double rotLow, double rotHigh,
            double scaleTolerance, int nMatchesStop, int detectionTries, bool allowMirror, bool verbose)
        {
            Solved = false;
            var cat = ReadCatalogue();
            if (cat.Count < 3) { log.AppendLine("No solution: too few catalogue stars."); return; }
            double ra0 = cat[0][0], dec0 = cat.Average(c => c[1]);
            ra0 = (ra0 + cat.Average(c => ((c[0] - ra0 + 540) % 360) - 180) + 360) % 360;
            var sky = cat.Select(c => { double xi, eta; WorldCoordinateSolution.Project(c[0], c[1], ra0, dec0, out xi, out eta); return new[] { xi * 3600, eta * 3600 }; }).ToList();
            List<double[]> stars = null;
            for (double k = 8; k >= 3 && (stars == null || stars.Count < nStars); k -= 1) stars = PointSourceExtractor.Stars(image.Image, k);
            stars = stars.Take(Math.Max(nStars, 3)).ToList();
            log.AppendLine(stars.Count + " image stars, " + sky.Count + " catalogue stars.");
            foreach (int parity in allowMirror ? new[] { 1, -1 } : new[] { 1 })
            {
                var a = stars.Select(p => new[] { parity * p[0], p[1] }).ToList();
                var pairs = PointMatcher.Match(a, sky, scaleLow, scaleHigh, 2 * scaleHigh, Math.Max(3, nMatchesStop));
                if (pairs == null) continue;
                var pix = pairs.Select(p => new[] { stars[p[0]][0] + 1, stars[p[0]][1] + 1 }).ToList();
                var t = PointMatcher.Affine(pix, pairs.Select(p => new[] { sky[p[1]][0] / 3600, sky[p[1]][1] / 3600 }).ToList());
                // Fitted again about the sky point at the image centre, which becomes the reference point.
                double xc = (image.Image.GetLength(0) + 1) / 2.0, yc = (image.Image.GetLength(1) + 1) / 2.0;
                Deproject(t[0] * xc + t[1] * yc + t[2], t[3] * xc + t[4] * yc + t[5], ra0, dec0, out ra0, out dec0);
                t = PointMatcher.Affine(pix, pairs.Select(p =>
                {
                    double xi, eta; WorldCoordinateSolution.Project(cat[p[1]][0], cat[p[1]][1], ra0, dec0, out xi, out eta); return new[] { xi, eta };
                }).ToList());
                double det = t[0] * t[4] - t[1] * t[3];
                WCS_Solution = new WorldCoordinateSolution
                {
                    CRVAL1 = ra0, CRVAL2 = dec0, CD_Matrix = new[,] { { t[0], t[1] }, { t[3], t[4] } },
                    CRPIX1 = -(t[4] * t[2] - t[1] * t[5]) / det, CRPIX2 = -(-t[3] * t[2] + t[0] * t[5]) / det
                };
                Solved = true;
                log.AppendLine("Solved with " + pairs.Count + " matched stars.");
                return;
            }
            log.AppendLine("No solution found.");
        }

        /// <summary>Sky position (deg) of the gnomonic standard coordinates xi, eta (deg) about ra0, dec0.</summary>
        static void Deproject(double xi, double eta, double ra0, double dec0, out double ra, out double dec)
        {
            double r = Math.PI / 180, x = xi * r, y = eta * r, d0 = dec0 * r, den = Math.Cos(d0) - y * Math.Sin(d0);
            ra = (ra0 + Math.Atan2(x, den) / r + 360) % 360;
            dec = Math.Atan2(Math.Sin(d0) + y * Math.Cos(d0), Math.Sqrt(x * x + den * den)) / r;
        }

        /// <summary>(ra, dec, mag) of the VOTable rows, brightest first, at most maxCatalogue.</summary>
        List<double[]> ReadCatalogue()
        {
            var doc = XDocument.Parse(votable);
            var fields = doc.Descendants().Where(e => e.Name.LocalName == "FIELD").Select(e => (string)e.Attribute("name")).ToList();
            int ir = fields.FindIndex(f => string.Equals(f, raCol, StringComparison.OrdinalIgnoreCase));
            int id = fields.FindIndex(f => string.Equals(f, decCol, StringComparison.OrdinalIgnoreCase));
            int im = fields.FindIndex(f => string.Equals(f, magCol, StringComparison.OrdinalIgnoreCase));
            var list = new List<double[]>();
            if (ir < 0 || id < 0) return list;
            foreach (var tr in doc.Descendants().Where(e => e.Name.LocalName == "TR"))
            {
                var td = tr.Elements().Where(e => e.Name.LocalName == "TD").Select(e => e.Value.Trim()).ToList();
                double r, d, m = 99;
                if (td.Count > Math.Max(ir, id) && double.TryParse(td[ir], NumberStyles.Float, CultureInfo.InvariantCulture, out r)
                    && double.TryParse(td[id], NumberStyles.Float, CultureInfo.InvariantCulture, out d))
                {
                    if (im >= 0 && im < td.Count && !double.TryParse(td[im], NumberStyles.Float, CultureInfo.InvariantCulture, out m)) m = 99;
                    list.Add(new[] { r, d, m });
                }
            }
            return list.OrderBy(c => c[2]).Take(maxCatalogue > 0 ? maxCatalogue : int.MaxValue).ToList();
        }
    }

    /// <summary>Stands in for MyFITS.PythonCheck: the version of the Python interpreter on the PATH.</summary>
    public class PythonCheck
    {
        /// <summary>E.g. "Python 3.11.6" followed by CR LF; throws when no interpreter runs.</summary>
        public string Version()
        {
            foreach (var exe in new[] { "python3", "python" })
            {
                try
                {
                    var psi = new System.Diagnostics.ProcessStartInfo(exe, "--version")
                    { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true, CreateNoWindow = true };
                    using (var p = System.Diagnostics.Process.Start(psi))
                    {
                        string s = p.StandardOutput.ReadToEnd() + p.StandardError.ReadToEnd();
                        p.WaitForExit();
                        if (p.ExitCode == 0 && s.Trim().Length > 0) return s.Trim() + "\r\n";
                    }
                }
                catch (System.ComponentModel.Win32Exception) { }
            }
            throw new InvalidOperationException("Python was not found.");
        }
    }
}
