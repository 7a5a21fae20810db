// Stands in for MyFITS.WorldCoordinateSolution: a gnomonic (TAN) plate solution (CRVAL, CRPIX, CD matrix) that maps
// pixels to sky and back, reads from and writes to a FITS header, and follows binning.
using System;

namespace MyFITS
{
    public class WorldCoordinateSolution
    {
        const double D2R = Math.PI / 180;
        public double CRVAL1, CRVAL2, CRPIX1, CRPIX2;
        /// <summary>CD matrix (degrees per pixel), Nothing while there is no solution.</summary>
        public double[,] CD_Matrix;

        public WorldCoordinateSolution() { }

        /// <summary>A solution from scale (arcsec/pixel), reference pixel and sky point (deg) and rotation (deg); east left unless flipped.</summary>
        public WorldCoordinateSolution(double arcsecPerPixel, double crpix1, double crpix2, bool flipped, double crval1, double crval2, double rotationDeg)
        {
            double s = arcsecPerPixel / 3600, c = Math.Cos(rotationDeg * D2R), n = Math.Sin(rotationDeg * D2R), cd1 = flipped ? s : -s;
            CRPIX1 = crpix1; CRPIX2 = crpix2; CRVAL1 = crval1; CRVAL2 = crval2;
            CD_Matrix = new[,] { { cd1 * c, -s * n }, { cd1 * n, s * c } };
        }

        internal static WorldCoordinateSolution FromHeader(FITSHeader h)
        {
            var w = new WorldCoordinateSolution
            {
                CRVAL1 = h.GetDouble("CRVAL1", 0), CRVAL2 = h.GetDouble("CRVAL2", 0),
                CRPIX1 = h.GetDouble("CRPIX1", 0), CRPIX2 = h.GetDouble("CRPIX2", 0)
            };
            if (h.GetKeyValue("CD1_1") != null)
                w.CD_Matrix = new[,] { { h.GetDouble("CD1_1", 0), h.GetDouble("CD1_2", 0) }, { h.GetDouble("CD2_1", 0), h.GetDouble("CD2_2", 0) } };
            else if (h.GetKeyValue("CDELT1") != null)
            {
                double c1 = h.GetDouble("CDELT1", 0), c2 = h.GetDouble("CDELT2", 0), r = h.GetDouble("CROTA2", 0) * D2R;
                w.CD_Matrix = new[,] { { c1 * Math.Cos(r), -c2 * Math.Sin(r) }, { c1 * Math.Sin(r), c2 * Math.Cos(r) } };
            }
            return w;
        }

        public void CopyFrom(WorldCoordinateSolution o)
        {
            CRVAL1 = o.CRVAL1; CRVAL2 = o.CRVAL2; CRPIX1 = o.CRPIX1; CRPIX2 = o.CRPIX2;
            CD_Matrix = o.CD_Matrix == null ? null : (double[,])o.CD_Matrix.Clone();
        }

        /// <summary>CD element i, j (1-based); 0 without a solution.</summary>
        public double GetCDi_j(int i, int j) { return CD_Matrix == null ? 0 : CD_Matrix[i - 1, j - 1]; }

        public void SetCRPIXn(int n, double value) { if (n == 1) CRPIX1 = value; else CRPIX2 = value; }

        /// <summary>Writes CTYPE, CRVAL, CRPIX, CD, CROTA2, CDELT (arcsec/pixel, or degrees when cdeltInDegrees) and CCVALS1/2 (CRVAL as sexagesimal text) to the header.</summary>
        public void CopyTo(FITSHeader h, bool cdeltInDegrees)
        {
            if (CD_Matrix == null) return;
            double s1 = Math.Sqrt(Sq(CD_Matrix[0, 0]) + Sq(CD_Matrix[1, 0])), s2 = Math.Sqrt(Sq(CD_Matrix[0, 1]) + Sq(CD_Matrix[1, 1]));
            double f = cdeltInDegrees ? 1 : 3600;
            h.SetKey("CTYPE1", "RA---TAN", "", true); h.SetKey("CTYPE2", "DEC--TAN", "", true);
            h.SetKey("CRVAL1", CRVAL1, "", true); h.SetKey("CRVAL2", CRVAL2, "", true);
            h.SetKey("CRPIX1", CRPIX1, "", true); h.SetKey("CRPIX2", CRPIX2, "", true);
            h.SetKey("CD1_1", CD_Matrix[0, 0], "", true); h.SetKey("CD1_2", CD_Matrix[0, 1], "", true);
            h.SetKey("CD2_1", CD_Matrix[1, 0], "", true); h.SetKey("CD2_2", CD_Matrix[1, 1], "", true);
            h.SetKey("CDELT1", s1 * f, "", true); h.SetKey("CDELT2", s2 * f, "", true);
            h.SetKey("CROTA2", Math.Atan2(CD_Matrix[1, 0], CD_Matrix[1, 1]) / D2R, "", true);
            // The reference point also as sexagesimal text, "HH:MM:SS.sss" and "+DD:MM:SS.ss".
            h.SetKey("CCVALS1", Sexagesimal(((CRVAL1 % 360) + 360) % 360 / 15, 3, false), "", true);
            h.SetKey("CCVALS2", Sexagesimal(CRVAL2, 2, true), "", true);
        }

        static string Sexagesimal(double v, int decimals, bool signed)
        {
            double a = Math.Round(Math.Abs(v) * 3600, decimals);
            string s = string.Format(System.Globalization.CultureInfo.InvariantCulture, "{0:00}:{1:00}:{2:00." + new string('0', decimals) + "}",
                Math.Floor(a / 3600), Math.Floor(a % 3600 / 60), a % 60);
            return (v < 0 ? "-" : signed ? "+" : "") + s;
        }

        static double Sq(double v) { return v * v; }

        /// <summary>The solution for an image binned by factor (read from header first when there is none yet).</summary>
        public void Bin(int factor, FITSHeader header)
        {
            if (CD_Matrix == null && header != null) CopyFrom(FromHeader(header));
            if (CD_Matrix == null || factor <= 0) return;
            CRPIX1 = (CRPIX1 - 0.5) / factor + 0.5; CRPIX2 = (CRPIX2 - 0.5) / factor + 0.5;
            for (int i = 0; i < 2; i++) for (int j = 0; j < 2; j++) CD_Matrix[i, j] *= factor;
        }

        /// <summary>Pixel (FITS 1-based, or 0-based when zeroBased) of sky position ra, dec (deg) in the given projection ("TAN").</summary>
        public void Get_Pixel(double ra, double dec, string projection, ref double x, ref double y, bool zeroBased)
        {
            if (CD_Matrix == null) throw new InvalidOperationException("No WCS solution.");
            double xi, eta;
            Project(ra, dec, CRVAL1, CRVAL2, out xi, out eta);
            double det = CD_Matrix[0, 0] * CD_Matrix[1, 1] - CD_Matrix[0, 1] * CD_Matrix[1, 0];
            x = CRPIX1 + (CD_Matrix[1, 1] * xi - CD_Matrix[0, 1] * eta) / det - (zeroBased ? 1 : 0);
            y = CRPIX2 + (-CD_Matrix[1, 0] * xi + CD_Matrix[0, 0] * eta) / det - (zeroBased ? 1 : 0);
        }

        /// <summary>Gnomonic standard coordinates (deg) of ra, dec about ra0, dec0.</summary>
        internal static void Project(double ra, double dec, double ra0, double dec0, out double xi, out double eta)
        {
            double a = (ra - ra0) * D2R, d = dec * D2R, d0 = dec0 * D2R;
            double cosc = Math.Sin(d0) * Math.Sin(d) + Math.Cos(d0) * Math.Cos(d) * Math.Cos(a);
            xi = Math.Cos(d) * Math.Sin(a) / cosc / D2R;
            eta = (Math.Cos(d0) * Math.Sin(d) - Math.Sin(d0) * Math.Cos(d) * Math.Cos(a)) / cosc / D2R;
        }
    }
}
