// Stands in for MyFITS.FITSImageSet: a set of same-size FITS images that can be aligned on their stars and combined
// pixel by pixel (sum, mean, median, sigma-clipped mean).
using System;
using System.Collections.Generic;
using System.Linq;
using MathNet.Numerics.Statistics;

namespace MyFITS
{
    public class FITSImageSet
    {
        readonly List<FITSImage> images = new List<FITSImage>();

        public FITSImage this[int index] { get { return images[index]; } }
        public int Count { get { return images.Count; } }

        /// <summary>Reads the files (progress, when given, gets the index of each image read).</summary>
        public void Load(IEnumerable<string> files, Action<int> progress = null, bool readWCS = true, bool applyScaling = true)
        {
            foreach (var f in files)
            {
                images.Add(new FITSImage(f, null, true, true, readWCS, applyScaling));
                progress?.Invoke(images.Count - 1);
            }
        }

        public void Add(FITSImage image) { images.Add(image); }

        /// <summary>Copies the non-structural cards of the first image's header into target.</summary>
        public void GatherHeaders(FITSImage target)
        {
            if (images.Count == 0) return;
            var skip = new HashSet<string> { "SIMPLE", "BITPIX", "NAXIS", "NAXIS1", "NAXIS2", "NAXIS3", "BZERO", "BSCALE", "EXTEND", "END" };
            var h = images[0].Header;
            for (int i = 0; i < h.Cards.Count; i++)
            {
                var c = h.Cards[i];
                if (skip.Contains(c.Key)) continue;
                if (c.Commentary) target.Header.SetKey(c.Key, "", c.Comment, true);
                else target.Header.SetKey(c.Key, c.Quoted ? (object)c.Value : c.Value, c.Comment, true);
            }
        }

        /// <summary>
        /// Aligns every image on image refIndex: stars are matched, the least-squares affine map from reference to image
        /// pixels is fitted, and the image is resampled ("bilinear", else nearest pixel). Without allowRotation or
        /// allowScale, the match only accepts rotations within 2 degrees or scales within 2 %.
        /// </summary>
        public void Register(int refIndex, string method, bool allowRotation, bool allowScale)
        {
            var refStars = PointSourceExtractor.Stars(images[refIndex].Image, 5);
            for (int n = 0; n < images.Count; n++)
            {
                if (n == refIndex) continue;
                var img = images[n].Image;
                var stars = PointSourceExtractor.Stars(img, 5);
                var pairs = PointMatcher.Match(refStars, stars, allowScale ? 0.5 : 0.98, allowScale ? 2 : 1.02, 3, 4);
                if (pairs == null) throw new InvalidOperationException("Image " + images[n].FileName + " could not be aligned.");
                var t = PointMatcher.Affine(pairs.Select(p => refStars[p[0]]).ToList(), pairs.Select(p => stars[p[1]]).ToList());
                if (!allowRotation && Math.Abs(Math.Atan2(t[3], t[0])) > 2 * Math.PI / 180) throw new InvalidOperationException("Image " + images[n].FileName + " is rotated.");
                int w = img.GetLength(0), h = img.GetLength(1);
                var r = new double[w, h];
                bool bilinear = string.Equals(method, "bilinear", StringComparison.OrdinalIgnoreCase);
                for (int x = 0; x < w; x++)
                    for (int y = 0; y < h; y++)
                    {
                        double u = t[0] * x + t[1] * y + t[2], v = t[3] * x + t[4] * y + t[5];
                        if (!bilinear) { int iu = (int)Math.Round(u), iv = (int)Math.Round(v); r[x, y] = iu >= 0 && iv >= 0 && iu < w && iv < h ? img[iu, iv] : 0; continue; }
                        int x0 = (int)Math.Floor(u), y0 = (int)Math.Floor(v);
                        if (x0 < 0 || y0 < 0 || x0 >= w - 1 || y0 >= h - 1) { r[x, y] = 0; continue; }
                        double fx = u - x0, fy = v - y0;
                        r[x, y] = img[x0, y0] * (1 - fx) * (1 - fy) + img[x0 + 1, y0] * fx * (1 - fy) + img[x0, y0 + 1] * (1 - fx) * fy + img[x0 + 1, y0 + 1] * fx * fy;
                    }
                images[n].SetImage(r, false, true);
            }
        }

        /// <summary>Combines the images pixel by pixel; ignoreNaN leaves NaN pixels out, normalize scales each image to the first one's mean.</summary>
        FITSImage Combine(bool ignoreNaN, bool normalize, Func<double[], double> f)
        {
            if (images.Count == 0) throw new InvalidOperationException("The image set is empty.");
            int w = images[0].Width, h = images[0].Height, n = images.Count;
            if (images.Any(i => i.Width != w || i.Height != h)) throw new InvalidOperationException("The images differ in size.");
            var k = images.Select(i => normalize && i.Mean != 0 ? images[0].Mean / i.Mean : 1.0).ToArray();
            var r = new double[w, h];
            var v = new List<double>(n);
            for (int x = 0; x < w; x++)
                for (int y = 0; y < h; y++)
                {
                    v.Clear();
                    for (int i = 0; i < n; i++) { double p = images[i].Image[x, y] * k[i]; if (!(ignoreNaN && double.IsNaN(p))) v.Add(p); }
                    r[x, y] = v.Count == 0 ? double.NaN : f(v.ToArray());
                }
            var result = new FITSImage("combined.fit", true);
            result.SetImage(r, true, true);
            return result;
        }

        public FITSImage Sum(bool ignoreNaN, bool normalize) { return Combine(ignoreNaN, normalize, a => a.Sum()); }
        public FITSImage Mean(bool ignoreNaN, bool normalize) { return Combine(ignoreNaN, normalize, a => a.Average()); }
        public FITSImage Median(bool ignoreNaN, bool normalize, Action<int> progress) { return Combine(ignoreNaN, normalize, a => ArrayStatistics.MedianInplace(a)); }

        /// <summary>Mean of the values within sigma standard deviations of the mean, repeated until none is dropped.</summary>
        public FITSImage MeanClipped(bool ignoreNaN, double sigma, bool normalize)
        {
            return Combine(ignoreNaN, normalize, a =>
            {
                var v = a.ToList();
                while (v.Count > 2)
                {
                    double m = v.Average(), sd = Math.Sqrt(v.Sum(p => (p - m) * (p - m)) / (v.Count - 1));
                    int before = v.Count;
                    if (sd > 0) v = v.Where(p => Math.Abs(p - m) <= sigma * sd).ToList();
                    if (v.Count == before || v.Count == 0) break;
                }
                return v.Count > 0 ? v.Average() : a.Average();
            });
        }
    }
}
