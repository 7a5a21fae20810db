// Stands in for the UCAC4Reader library (namespaces StarCatalogues, StarCatalogues.UCAC4): region queries on the
// binary UCAC4 zone files. Each of the 900 zones (0.2 deg of declination, z001 at the south pole) is a file of
// 78-byte little-endian records sorted by RA, so a region is read by binary search on RA.
using System;
using System.Collections.Generic;
using System.IO;

namespace StarCatalogues
{
    public interface IStar
    {
        /// <summary>UCAC4 number as "zzz0nnnnnn": zone, a 0, running number in the zone ("UCAC4 zzz-nnnnnn").</summary>
        string StarNo { get; }
        /// <summary>Position at the epoch asked for, degrees.</summary>
        double RADeg { get; }
        double DEDeg { get; }
    }
}

namespace StarCatalogues.UCAC4
{
    public class UCAC4Entry : IStar
    {
        public string StarNo { get; internal set; }
        public double RADeg { get; internal set; }
        public double DEDeg { get; internal set; }
        /// <summary>Catalogue position at epoch J2000, degrees.</summary>
        public double RAJ2000 { get; internal set; }
        public double DEJ2000 { get; internal set; }
        /// <summary>UCAC fit-model magnitude (20 when missing).</summary>
        public double MagModel { get; internal set; }
        /// <summary>2MASS J and K, APASS B, V, g, r, i magnitudes (20 when missing).</summary>
        public double MagJ { get; internal set; }
        public double MagK { get; internal set; }
        public double MagB { get; internal set; }
        public double MagV { get; internal set; }
        public double Mag_g { get; internal set; }
        public double Mag_r { get; internal set; }
        public double Mag_i { get; internal set; }
        /// <summary>Raw catalogue fields: 2MASS key, 2MASS H (millimag), 2MASS J/H/K errors and APASS errors (1/100 mag).</summary>
        public int TVM_pts_key { get; internal set; }
        public int TVM_h_m { get; internal set; }
        public int TVM_e2mpho { get; internal set; }
        public int TVM_e2mpho2 { get; internal set; }
        public int TVM_e2mpho3 { get; internal set; }
        public int TVM_apase_B { get; internal set; }
        public int TVM_apase_V { get; internal set; }
        public int TVM_apase_g { get; internal set; }
        public int TVM_apase_r { get; internal set; }
        public int TVM_apase_i { get; internal set; }
    }

    public class UCAC4Catalogue
    {
        const int RecordLength = 78;
        const double MasPerDeg = 3600000.0;
        readonly string zoneFolder;

        /// <summary>zoneFolder: the u4b folder holding z001..z900; workFolder is not needed by this reader.</summary>
        public UCAC4Catalogue(string zoneFolder, string workFolder)
        {
            if (Path.DirectorySeparatorChar != '\\') zoneFolder = zoneFolder.Replace('\\', Path.DirectorySeparatorChar);
            this.zoneFolder = zoneFolder;
        }

        /// <summary>Stars within radius (deg) of (ra, dec) (deg, J2000) down to maxMag (UCAC model magnitude), moved by proper motion to epoch (year).</summary>
        public List<IStar> GetStarsInRegion(double ra, double dec, double radius, double maxMag, double epoch)
        {
            var result = new List<IStar>();
            double decLo = Math.Max(-90, dec - radius), decHi = Math.Min(90, dec + radius);
            int zLo = Math.Max(1, (int)Math.Floor((decLo + 90) / 0.2) + 1), zHi = Math.Min(900, (int)Math.Floor((decHi + 90) / 0.2) + 1);
            double maxAbs = Math.Max(Math.Abs(decLo), Math.Abs(decHi));
            double halfWidth = maxAbs >= 89.999 ? 180 : radius / Math.Cos(maxAbs * Math.PI / 180) + 1e-6;
            var ranges = new List<double[]>();
            if (halfWidth >= 180) ranges.Add(new[] { 0.0, 360.0 });
            else
            {
                double lo = ra - halfWidth, hi = ra + halfWidth;
                if (lo < 0) { ranges.Add(new[] { lo + 360, 360.0 }); lo = 0; }
                if (hi > 360) { ranges.Add(new[] { 0.0, hi - 360 }); hi = 360; }
                ranges.Add(new[] { lo, hi });
            }
            var rec = new byte[RecordLength];
            for (int zone = zLo; zone <= zHi; zone++)
            {
                using (var fs = new FileStream(Path.Combine(zoneFolder, "z" + zone.ToString("000")), FileMode.Open, FileAccess.Read, FileShare.Read))
                {
                    long n = fs.Length / RecordLength;
                    foreach (var r in ranges)
                    {
                        for (long i = FirstAtOrAfter(fs, n, r[0] * MasPerDeg, rec); i < n; i++)
                        {
                            Read(fs, i, rec);
                            if (BitConverter.ToInt32(rec, 0) > r[1] * MasPerDeg) break;
                            var s = Decode(rec, zone, i + 1, epoch);
                            if (s.MagModel <= maxMag && Separation(ra, dec, s.RADeg, s.DEDeg) <= radius) result.Add(s);
                        }
                    }
                }
            }
            return result;
        }

        static void Read(FileStream fs, long index, byte[] rec)
        {
            fs.Position = index * RecordLength;
            int got = 0;
            while (got < RecordLength)
            {
                int k = fs.Read(rec, got, RecordLength - got);
                if (k <= 0) throw new EndOfStreamException("Truncated UCAC4 zone file " + fs.Name);
                got += k;
            }
        }

        static long FirstAtOrAfter(FileStream fs, long n, double raMas, byte[] rec)
        {
            long lo = 0, hi = n;
            while (lo < hi)
            {
                long mid = (lo + hi) / 2;
                Read(fs, mid, rec);
                if (BitConverter.ToInt32(rec, 0) < raMas) lo = mid + 1; else hi = mid;
            }
            return lo;
        }

        static UCAC4Entry Decode(byte[] b, int zone, long number, double epoch)
        {
            // all fields little-endian: ra, spd (mas), magm, maga (millimag), ..., pmra2, pmdc2 (0.1 mas/yr) at 24/26,
            // pts_key 30, j_m h_m k_m 34..38, e2mpho 43..45, apasm B V g r i 46..54, apase 56..60
            Func<int, int> i2 = o => BitConverter.ToInt16(b, o);
            Func<int, int> u1 = o => b[o];
            double raJ = BitConverter.ToInt32(b, 0) / MasPerDeg, deJ = BitConverter.ToInt32(b, 4) / MasPerDeg - 90;
            int magm = i2(8), maga = i2(10);
            double years = epoch - 2000, pmra = i2(24) == 32767 ? 0 : i2(24), pmde = i2(26) == 32767 ? 0 : i2(26);
            double cosd = Math.Cos(deJ * Math.PI / 180);
            double raE = raJ + (cosd > 1e-9 ? pmra * 1e-4 / 3600 * years / cosd : 0), deE = deJ + pmde * 1e-4 / 3600 * years;
            return new UCAC4Entry
            {
                StarNo = zone.ToString("000") + "0" + number.ToString("000000"),
                RAJ2000 = raJ, DEJ2000 = deJ,
                RADeg = ((raE % 360) + 360) % 360, DEDeg = deE,
                MagModel = (magm != 20000 ? magm : maga) / 1000.0,
                TVM_pts_key = BitConverter.ToInt32(b, 30),
                MagJ = i2(34) / 1000.0, TVM_h_m = i2(36), MagK = i2(38) / 1000.0,
                TVM_e2mpho = u1(43), TVM_e2mpho2 = u1(44), TVM_e2mpho3 = u1(45),
                MagB = i2(46) / 1000.0, MagV = i2(48) / 1000.0, Mag_g = i2(50) / 1000.0, Mag_r = i2(52) / 1000.0, Mag_i = i2(54) / 1000.0,
                TVM_apase_B = u1(56), TVM_apase_V = u1(57), TVM_apase_g = u1(58), TVM_apase_r = u1(59), TVM_apase_i = u1(60)
            };
        }

        static double Separation(double ra1, double de1, double ra2, double de2)
        {
            const double d = Math.PI / 180;
            double c = Math.Sin(de1 * d) * Math.Sin(de2 * d) + Math.Cos(de1 * d) * Math.Cos(de2 * d) * Math.Cos((ra1 - ra2) * d);
            return Math.Acos(Math.Max(-1, Math.Min(1, c))) / d;
        }
    }
}
