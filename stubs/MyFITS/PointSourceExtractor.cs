// Stands in for MyFITS.PointSourceExtractor: finds point sources as connected groups of pixels above the background
// and measures their centroids, volumes (background-subtracted flux) and signal-to-noise ratios.
using System;
using System.Collections.Generic;
using System.Linq;
using MathNet.Numerics.Statistics;

namespace MyFITS
{
    public class PointSourceExtractor
    {
        public int N_Sources { get; private set; }
        public double[] Centroids_X { get; private set; } = new double[0];
        public double[] Centroids_Y { get; private set; } = new double[0];
        public double[] Centroids_Volume { get; private set; } = new double[0];
        public double[] Signal_to_Noise_SNR { get; private set; } = new double[0];

        /// <summary>
        /// Sources are 8-connected groups of at least two pixels more than pixMin above the median background;
        /// a group whose peak exceeds pixMax (saturation) is left out, as is one touching the image edge within
        /// kernelRadius pixels. Centroids are FITS pixel coordinates (the first pixel's centre is 1, 1), as the
        /// program's WCS transforms take them. Results are sorted by volume, brightest first. The other arguments are accepted
        /// for the callers' form; saveFile, when not empty, gets one "x y volume snr" line per source.
        /// </summary>
        public void Extract_Sources(double[,] img, double saturation, double pixMin, double pixMax, double hfdMin, double hfdMax,
            bool allStars, int kernelRadius, int shortestPerimeter, bool removeColinear, string saveFile, bool[,] allowed,
            bool volumeOnly, double minSeparation, bool verbose, bool debug)
        {
            int w = img.GetLength(0), h = img.GetLength(1);
            double bg, noise;
            Background(img, out bg, out noise);
            var seen = new bool[w, h];
            var found = new List<double[]>();
            var stack = new Stack<int>();
            int edge = Math.Max(0, kernelRadius);
            for (int sx = 0; sx < w; sx++)
                for (int sy = 0; sy < h; sy++)
                {
                    if (seen[sx, sy] || !(img[sx, sy] - bg > pixMin)) continue;
                    double sum = 0, sxw = 0, syw = 0, peak = double.MinValue; int n = 0; bool atEdge = false;
                    stack.Push(sx * h + sy); seen[sx, sy] = true;
                    while (stack.Count > 0)
                    {
                        int p = stack.Pop(), x = p / h, y = p % h;
                        double v = img[x, y] - bg;
                        sum += v; sxw += v * x; syw += v * y; n++; peak = Math.Max(peak, img[x, y]);
                        if (x < edge || y < edge || x >= w - edge || y >= h - edge) atEdge = true;
                        for (int dx = -1; dx <= 1; dx++)
                            for (int dy = -1; dy <= 1; dy++)
                            {
                                int nx = x + dx, ny = y + dy;
                                if (nx < 0 || ny < 0 || nx >= w || ny >= h || seen[nx, ny] || !(img[nx, ny] - bg > pixMin)) continue;
                                seen[nx, ny] = true; stack.Push(nx * h + ny);
                            }
                    }
                    if (n < 2 || atEdge || peak > pixMax || allowed != null && !allowed[sx, sy]) continue;
                    found.Add(new[] { sxw / sum + 1, syw / sum + 1, sum, sum / (noise * Math.Sqrt(n)) });
                }
            found = found.OrderByDescending(f => f[2]).ToList();
            N_Sources = found.Count;
            Centroids_X = found.Select(f => f[0]).ToArray();
            Centroids_Y = found.Select(f => f[1]).ToArray();
            Centroids_Volume = found.Select(f => f[2]).ToArray();
            Signal_to_Noise_SNR = found.Select(f => f[3]).ToArray();
            if (!string.IsNullOrEmpty(saveFile))
                System.IO.File.WriteAllLines(saveFile, found.Select(f => string.Join(" ", f.Select(v => v.ToString(System.Globalization.CultureInfo.InvariantCulture)))));
        }

        /// <summary>Median background and robust noise (1.4826 x median absolute deviation) of a pixel sample.</summary>
        internal static void Background(double[,] img, out double bg, out double noise)
        {
            int w = img.GetLength(0), h = img.GetLength(1);
            var sample = new List<double>();
            int step = Math.Max(1, (int)Math.Sqrt((double)w * h / 100000));
            for (int x = 0; x < w; x += step) for (int y = 0; y < h; y += step) if (!double.IsNaN(img[x, y])) sample.Add(img[x, y]);
            var arr = sample.ToArray();
            bg = ArrayStatistics.MedianInplace(arr);
            for (int i = 0; i < arr.Length; i++) arr[i] = Math.Abs(arr[i] - bg);
            noise = Math.Max(1e-9, 1.4826 * ArrayStatistics.MedianInplace(arr));
        }

        /// <summary>Sources more than nSigma noise above the background, brightest first, as (x, y) array indices.</summary>
        internal static List<double[]> Stars(double[,] img, double nSigma)
        {
            double bg, noise;
            Background(img, out bg, out noise);
            var p = new PointSourceExtractor();
            p.Extract_Sources(img, double.MaxValue, nSigma * noise, double.MaxValue, 0, double.MaxValue, false, 2, 2, false, "", null, false, 0, false, false);
            return Enumerable.Range(0, p.N_Sources).Select(i => new[] { p.Centroids_X[i] - 1, p.Centroids_Y[i] - 1 }).ToList();
        }
    }

    /// <summary>Finds the similarity transform (scale, rotation, shift) that lays one point list onto another.</summary>
    internal static class PointMatcher
    {
        /// <summary>
        /// a and b: points, brightest first. Tries every pair of a against every pair of b, keeps scale within
        /// sMin..sMax, votes on (scale, rotation), and for the best votes counts points of a that land within tol of a
        /// point of b. Returns the index pairs of the best match, or null when fewer than minMatches agree.
        /// </summary>
        public static List<int[]> Match(IList<double[]> a, IList<double[]> b, double sMin, double sMax, double tol, int minMatches)
        {
            int na = Math.Min(a.Count, 30), nb = Math.Min(b.Count, 60);
            var votes = new Dictionary<long, List<double[]>>();
            for (int i = 0; i < na; i++)
                for (int j = i + 1; j < na; j++)
                {
                    double ax = a[j][0] - a[i][0], ay = a[j][1] - a[i][1], da = Math.Sqrt(ax * ax + ay * ay);
                    if (da < 1e-9) continue;
                    for (int k = 0; k < nb; k++)
                        for (int l = 0; l < nb; l++)
                        {
                            if (k == l) continue;
                            double bx = b[l][0] - b[k][0], by = b[l][1] - b[k][1], s = Math.Sqrt(bx * bx + by * by) / da;
                            if (s < sMin || s > sMax) continue;
                            double rot = Math.Atan2(by, bx) - Math.Atan2(ay, ax);
                            long key = (long)Math.Round(Math.Log(s) / 0.01) * 1000 + (long)Math.Round((rot + 4 * Math.PI) % (2 * Math.PI) / (Math.PI / 180));
                            List<double[]> list;
                            if (!votes.TryGetValue(key, out list)) votes[key] = list = new List<double[]>();
                            list.Add(new double[] { s, rot, i, k });
                        }
                }
            List<int[]> best = null;
            foreach (var bin in votes.Values.OrderByDescending(v => v.Count).Take(15))
                foreach (var c in bin.Take(20))
                {
                    double s = c[0], cs = Math.Cos(c[1]) * s, sn = Math.Sin(c[1]) * s;
                    var pa = a[(int)c[2]]; var pb = b[(int)c[3]];
                    double tx = pb[0] - (cs * pa[0] - sn * pa[1]), ty = pb[1] - (sn * pa[0] + cs * pa[1]);
                    var pairs = new List<int[]>();
                    for (int i = 0; i < a.Count; i++)
                    {
                        double x = cs * a[i][0] - sn * a[i][1] + tx, y = sn * a[i][0] + cs * a[i][1] + ty;
                        int bestK = -1; double bestD = tol * tol;
                        for (int k = 0; k < b.Count; k++)
                        {
                            double d = (b[k][0] - x) * (b[k][0] - x) + (b[k][1] - y) * (b[k][1] - y);
                            if (d < bestD) { bestD = d; bestK = k; }
                        }
                        if (bestK >= 0) pairs.Add(new[] { i, bestK });
                    }
                    if (best == null || pairs.Count > best.Count) best = pairs;
                }
            return best != null && best.Count >= minMatches ? best : null;
        }

        /// <summary>Least-squares affine map u = p0 x + p1 y + p2, v = p3 x + p4 y + p5 from matched points (MathNet solve).</summary>
        public static double[] Affine(IList<double[]> from, IList<double[]> to)
        {
            int n = from.Count;
            var A = MathNet.Numerics.LinearAlgebra.Matrix<double>.Build.Dense(n, 3, (r, c) => c == 0 ? from[r][0] : c == 1 ? from[r][1] : 1);
            var u = A.Solve(MathNet.Numerics.LinearAlgebra.Vector<double>.Build.Dense(n, r => to[r][0]));
            var v = A.Solve(MathNet.Numerics.LinearAlgebra.Vector<double>.Build.Dense(n, r => to[r][1]));
            return new[] { u[0], u[1], u[2], v[0], v[1], v[2] };
        }
    }
}
