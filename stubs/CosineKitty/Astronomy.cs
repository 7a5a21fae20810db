// Stands in for CosineKitty's Astronomy Engine (CosineKitty.Astronomy.Constellation): finds the IAU constellation
// that holds a J2000 position, by precessing it to B1875 and looking it up in the Roman (1987) boundary table.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;

namespace CosineKitty
{
    public struct ConstellationInfo
    {
        /// <summary>Three-letter IAU abbreviation, e.g. "Ori".</summary>
        public readonly string Symbol;
        public ConstellationInfo(string symbol) { Symbol = symbol; }
    }

    public static class Astronomy
    {
        struct Border { public double RaLo, RaHi, DecLo; public string Symbol; }
        static List<Border> borders;

        static List<Border> Borders()
        {
            if (borders != null) return borders;
            var list = new List<Border>();
            using (var s = typeof(Astronomy).Assembly.GetManifestResourceStream("ConstellationBoundaries.txt"))
            using (var r = new StreamReader(s))
            {
                string line;
                while ((line = r.ReadLine()) != null)
                {
                    if (line.StartsWith("#")) continue;
                    var f = line.Split((char[])null, StringSplitOptions.RemoveEmptyEntries);
                    if (f.Length < 4) continue;
                    list.Add(new Border
                    {
                        RaLo = double.Parse(f[0], CultureInfo.InvariantCulture),
                        RaHi = double.Parse(f[1], CultureInfo.InvariantCulture),
                        DecLo = double.Parse(f[2], CultureInfo.InvariantCulture),
                        Symbol = f[3]
                    });
                }
            }
            return borders = list;
        }

        /// <summary>Constellation of a J2000 position: ra in sidereal hours, dec in degrees.</summary>
        public static ConstellationInfo Constellation(double ra, double dec)
        {
            // IAU 1976 precession from J2000 back to B1875.0 (JD 2405889.25855)
            const double as2rad = Math.PI / 180.0 / 3600.0;
            double t = (2405889.258550475 - 2451545.0) / 36525.0;
            double zeta = (2306.2181 * t + 0.30188 * t * t + 0.017998 * t * t * t) * as2rad;
            double z = (2306.2181 * t + 1.09468 * t * t + 0.018203 * t * t * t) * as2rad;
            double theta = (2004.3109 * t - 0.42665 * t * t - 0.041833 * t * t * t) * as2rad;
            double a0 = ra * 15.0 * Math.PI / 180.0, d0 = dec * Math.PI / 180.0;
            double A = Math.Cos(d0) * Math.Sin(a0 + zeta);
            double B = Math.Cos(theta) * Math.Cos(d0) * Math.Cos(a0 + zeta) - Math.Sin(theta) * Math.Sin(d0);
            double C = Math.Sin(theta) * Math.Cos(d0) * Math.Cos(a0 + zeta) + Math.Cos(theta) * Math.Sin(d0);
            double raB = (Math.Atan2(A, B) + z) * 12.0 / Math.PI;
            raB = ((raB % 24.0) + 24.0) % 24.0;
            double decB = Math.Asin(Math.Max(-1.0, Math.Min(1.0, C))) * 180.0 / Math.PI;
            foreach (var b in Borders())
                if (decB >= b.DecLo && raB >= b.RaLo && raB < b.RaHi) return new ConstellationInfo(b.Symbol);
            return new ConstellationInfo("Oct"); // the table's last band covers the south pole
        }
    }
}
