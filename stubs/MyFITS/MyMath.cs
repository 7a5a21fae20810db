// Stands in for MyFITS.MyMath and MyFITS.MyBitMap: image binning and the conversion of an image to a grey bitmap.
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Runtime.InteropServices;

namespace MyFITS
{
    public static class MyMath
    {
        /// <summary>Sums bx x by blocks; with dropPartial the incomplete edge blocks are left out, else they are kept as partial sums.</summary>
        public static double[,] Bin(double[,] img, int bx, int by, bool dropPartial) { return Bin(img, bx, by, dropPartial, false); }

        /// <summary>Averages bx x by blocks (edges as in Bin).</summary>
        public static double[,] BinAverage(double[,] img, int bx, int by, bool dropPartial) { return Bin(img, bx, by, dropPartial, true); }

        static double[,] Bin(double[,] img, int bx, int by, bool dropPartial, bool average)
        {
            int w = img.GetLength(0), h = img.GetLength(1);
            int nw = dropPartial ? w / bx : (w + bx - 1) / bx, nh = dropPartial ? h / by : (h + by - 1) / by;
            var r = new double[nw, nh];
            var n = new int[nw, nh];
            for (int x = 0; x < nw * bx && x < w; x++)
                for (int y = 0; y < nh * by && y < h; y++) { r[x / bx, y / by] += img[x, y]; n[x / bx, y / by]++; }
            if (average) for (int x = 0; x < nw; x++) for (int y = 0; y < nh; y++) if (n[x, y] > 0) r[x, y] /= n[x, y];
            return r;
        }
    }

    public static class MyBitMap
    {
        /// <summary>
        /// A 24-bit grey bitmap of the image (from pixel x0, y0 to the end), values mapped linearly from limits(0)..limits(1)
        /// to black..white (white..black when not positive), bitmap pixel (x, y) = Image(x0 + w - 1 - x, y0 + h - 1 - y) (turned half round; the program's views turn it back). Values outside the
        /// limits are clipped to black or white, or shown black when clip is False.
        /// </summary>
        public static Bitmap FITSImageToBmp(FITSImage img, int x0, int y0, bool positive, double[] limits, bool clip)
        {
            var d = img.Image;
            int w = d.GetLength(0) - x0, h = d.GetLength(1) - y0;
            double lo = limits != null && limits.Length > 1 ? limits[0] : img.Min, hi = limits != null && limits.Length > 1 ? limits[1] : img.Max;
            double k = hi > lo ? 255.0 / (hi - lo) : 0;
            var bmp = new Bitmap(w, h, PixelFormat.Format24bppRgb);
            var bd = bmp.LockBits(new Rectangle(0, 0, w, h), ImageLockMode.WriteOnly, bmp.PixelFormat);
            var row = new byte[bd.Stride];
            for (int r = 0; r < h; r++)
            {
                int y = y0 + h - 1 - r;
                for (int x = 0; x < w; x++)
                {
                    double v = (d[x0 + w - 1 - x, y] - lo) * k;
                    byte g = (byte)(double.IsNaN(v) || !clip && (v < 0 || v > 255) ? 0 : Math.Max(0, Math.Min(255, v)));
                    if (!positive) g = (byte)(255 - g);
                    row[3 * x] = row[3 * x + 1] = row[3 * x + 2] = g;
                }
                Marshal.Copy(row, 0, bd.Scan0 + r * bd.Stride, bd.Stride);
            }
            bmp.UnlockBits(bd);
            return bmp;
        }
    }
}
