// Stands in for MyFITS.FITSImage: a 2-D FITS image (Image(x, y), x along NAXIS1) with its header and WCS; reads
// and writes FITS files (BITPIX 8/16/32/64/-32/-64, BZERO/BSCALE) and gives pixel statistics and image arithmetic.
using System;
using System.Collections.Generic;
using System.IO;
using MathNet.Numerics.Statistics;

namespace MyFITS
{
    public class FITSImage
    {
        double[,] image;
        double min, max, mean, stdv, median = double.NaN;
        bool statsDone;

        public FITSHeader Header { get; set; }
        public WorldCoordinateSolution WCS { get; set; } = new WorldCoordinateSolution();
        /// <summary>Folder with a trailing separator, file name, and both together.</summary>
        public string FilePath { get; private set; }
        public string FileName { get; private set; }
        public string FullFileName { get { return FilePath + FileName; } }

        /// <summary>Reads a FITS file.</summary>
        public FITSImage(string fileName) : this(fileName, null) { }

        /// <summary>An empty image that will be written under fileName; overwrite is kept for WriteImage.</summary>
        public FITSImage(string fileName, bool overwrite)
        {
            SetName(fileName);
            Header = new FITSHeader();
            Header.SetKey("SIMPLE", "T", true);
            Header.SetKey("BITPIX", "-32", true);
            Header.SetKey("NAXIS", "2", true);
        }

        /// <summary>
        /// With image Nothing, reads fileName: its header when readHeader, its pixels (BSCALE/BZERO applied) when
        /// readImageData, its WCS when readWCS. With an image (any numeric 2-D array), takes it as the pixels and reads
        /// the header of fileName only when readHeader and the file exists.
        /// </summary>
        public FITSImage(string fileName, Array image, bool readHeader = true, bool readImageData = true, bool readWCS = true, bool applyScaling = true)
        {
            SetName(fileName);
            Header = new FITSHeader();
            if (image == null || readHeader && File.Exists(fileName))
            {
                var f = new nom.tam.fits.Fits(fileName);
                try
                {
                    var hdu = (nom.tam.fits.ImageHDU)f.GetHDU(0);
                    if (readHeader || image == null) Header.Load(hdu.Header);
                    if (image == null && readImageData)
                    {
                        int w = hdu.Header.GetIntValue("NAXIS1", 0), h = hdu.Header.GetIntValue("NAXIS2", 1);
                        double bs = applyScaling ? hdu.Header.GetDoubleValue("BSCALE", 1) : 1, bz = applyScaling ? hdu.Header.GetDoubleValue("BZERO", 0) : 0;
                        var raw = hdu.ToDoubles();
                        var img = new double[w, h];
                        for (int y = 0, i = 0; y < h; y++) for (int x = 0; x < w; x++, i++) img[x, y] = raw[i] * bs + bz;
                        this.image = img;
                    }
                }
                finally { f.Close(); }
            }
            else
            {
                Header.SetKey("SIMPLE", "T", true);
                Header.SetKey("BITPIX", "-32", true);
                Header.SetKey("NAXIS", "2", true);
            }
            if (image != null) SetImage(image, true, true);
            if (readWCS) WCS = WorldCoordinateSolution.FromHeader(Header);
        }

        void SetName(string fileName)
        {
            int k = Math.Max(fileName.LastIndexOf('/'), fileName.LastIndexOf('\\'));
            FilePath = fileName.Substring(0, k + 1);
            FileName = fileName.Substring(k + 1);
        }

        /// <summary>The pixels, Image(x, y).</summary>
        public double[,] Image { get { return image; } }
        public int Width { get { return image != null ? image.GetLength(0) : (int)Header.GetDouble("NAXIS1", 0); } }
        public int Height { get { return image != null ? image.GetLength(1) : (int)Header.GetDouble("NAXIS2", 0); } }

        /// <summary>Replaces the pixels (any numeric 2-D array); updateHeader sets NAXIS1/NAXIS2. Statistics are recomputed when next asked.</summary>
        public void SetImage(Array newImage, bool updateHeader, bool recomputeStatistics)
        {
            var d = newImage as double[,];
            if (d == null)
            {
                d = new double[newImage.GetLength(0), newImage.GetLength(1)];
                for (int x = 0; x < d.GetLength(0); x++) for (int y = 0; y < d.GetLength(1); y++) d[x, y] = Convert.ToDouble(newImage.GetValue(x, y));
            }
            image = d;
            statsDone = false; median = double.NaN;
            if (updateHeader)
            {
                Header.SetKey("NAXIS", "2", true);
                Header.SetKey("NAXIS1", d.GetLength(0).ToString(), true);
                Header.SetKey("NAXIS2", d.GetLength(1).ToString(), true);
            }
        }

        void Stats()
        {
            if (statsDone) return;
            double s = 0, s2 = 0; long n = 0;
            min = double.MaxValue; max = double.MinValue;
            foreach (var v in image)
            {
                if (double.IsNaN(v)) continue;
                if (v < min) min = v;
                if (v > max) max = v;
                s += v; s2 += v * v; n++;
            }
            mean = n > 0 ? s / n : double.NaN;
            stdv = n > 1 ? Math.Sqrt(Math.Max(0, (s2 - s * s / n) / (n - 1))) : 0;
            statsDone = true;
        }

        public double Min { get { Stats(); return min; } }
        public double Max { get { Stats(); return max; } }
        public double Mean { get { Stats(); return mean; } }
        /// <summary>Sample standard deviation of the pixels.</summary>
        public double Stdv { get { Stats(); return stdv; } }

        public double Median()
        {
            if (double.IsNaN(median))
            {
                var a = new List<double>(image.Length);
                foreach (var v in image) if (!double.IsNaN(v)) a.Add(v);
                median = ArrayStatistics.MedianInplace(a.ToArray());
            }
            return median;
        }

        /// <summary>Writes the image to its own file name.</summary>
        public void WriteImage(TypeCode type, bool overwrite) { WriteImage(FullFileName, type, overwrite); }

        /// <summary>
        /// Writes header and pixels to fileName (which becomes the image's file name) in the FITS type of the type code:
        /// Byte 8, (U)Int16 16, (U)Int32 32, (U)Int64 64, Single -32, Double -64. Unsigned types get BZERO 2^(n-1)
        /// unless the data is negative; integer pixels are rounded and clipped to the range.
        /// </summary>
        public void WriteImage(string fileName, TypeCode type, bool overwrite)
        {
            if (!overwrite && File.Exists(fileName)) throw new IOException("File exists: " + fileName);
            int bitpix = type == TypeCode.Byte || type == TypeCode.SByte ? 8 : type == TypeCode.Int16 || type == TypeCode.UInt16 ? 16
                       : type == TypeCode.Int32 || type == TypeCode.UInt32 ? 32 : type == TypeCode.Int64 || type == TypeCode.UInt64 ? 64
                       : type == TypeCode.Double ? -64 : -32;
            bool unsigned = (type == TypeCode.UInt16 || type == TypeCode.UInt32 || type == TypeCode.UInt64) && Min >= 0;
            double bzero = unsigned ? Math.Pow(2, bitpix - 1) : 0;
            double lo = bitpix == 8 ? 0 : -Math.Pow(2, bitpix - 1), hi = bitpix == 8 ? 255 : Math.Pow(2, bitpix - 1) - 1;
            int w = Width, h = Height, size = Math.Abs(bitpix) / 8;
            var data = new byte[(long)w * h * size];
            var buf = new byte[8];
            for (int y = 0, i = 0; y < h; y++)
                for (int x = 0; x < w; x++, i += size)
                {
                    double v = image[x, y];
                    byte[] b;
                    if (bitpix == -32) b = BitConverter.GetBytes((float)v);
                    else if (bitpix == -64) b = BitConverter.GetBytes(v);
                    else
                    {
                        double r = double.IsNaN(v) ? 0 : Math.Max(lo, Math.Min(hi, Math.Round(v - bzero)));
                        b = bitpix == 8 ? new[] { (byte)r } : bitpix == 16 ? BitConverter.GetBytes((short)r)
                          : bitpix == 32 ? BitConverter.GetBytes((int)r) : BitConverter.GetBytes((long)r);
                    }
                    if (BitConverter.IsLittleEndian) Array.Reverse(b);
                    Buffer.BlockCopy(b, 0, data, i, size);
                }
            var structural = new List<KeyValuePair<string, object>>
            {
                new KeyValuePair<string, object>("SIMPLE", true), new KeyValuePair<string, object>("BITPIX", bitpix),
                new KeyValuePair<string, object>("NAXIS", 2), new KeyValuePair<string, object>("NAXIS1", w),
                new KeyValuePair<string, object>("NAXIS2", h)
            };
            if (bzero != 0) { structural.Add(new KeyValuePair<string, object>("BZERO", bzero)); structural.Add(new KeyValuePair<string, object>("BSCALE", 1)); }
            var hdu = nom.tam.fits.ImageHDU.Create(Header.ToTamHeader(structural), data);
            using (var fs = new FileStream(fileName, FileMode.Create, FileAccess.Write))
            using (var s = new nom.tam.util.BufferedDataStream(fs)) hdu.Write(s);
            Header.SetKey("BITPIX", bitpix.ToString(), true);
            Header.RemoveKey("BZERO"); Header.RemoveKey("BSCALE");
            if (bzero != 0) { Header.SetKey("BZERO", bzero.ToString("R", System.Globalization.CultureInfo.InvariantCulture), true); Header.SetKey("BSCALE", "1", true); }
            SetName(fileName);
        }

        static double[,] Apply(FITSImage a, Func<double, double> f)
        {
            int w = a.Width, h = a.Height;
            var r = new double[w, h];
            for (int x = 0; x < w; x++) for (int y = 0; y < h; y++) r[x, y] = f(a.image[x, y]);
            return r;
        }

        static double[,] Apply(FITSImage a, FITSImage b, Func<double, double, double> f)
        {
            int w = a.Width, h = a.Height;
            if (b.Width != w || b.Height != h) throw new ArgumentException("The images differ in size.");
            var r = new double[w, h];
            for (int x = 0; x < w; x++) for (int y = 0; y < h; y++) r[x, y] = f(a.image[x, y], b.image[x, y]);
            return r;
        }

        public static double[,] operator +(FITSImage a, FITSImage b) { return Apply(a, b, (p, q) => p + q); }
        public static double[,] operator -(FITSImage a, FITSImage b) { return Apply(a, b, (p, q) => p - q); }
        public static double[,] operator *(FITSImage a, FITSImage b) { return Apply(a, b, (p, q) => p * q); }
        public static double[,] operator /(FITSImage a, FITSImage b) { return Apply(a, b, (p, q) => p / q); }
        public static double[,] operator +(FITSImage a, double s) { return Apply(a, p => p + s); }
        public static double[,] operator -(FITSImage a, double s) { return Apply(a, p => p - s); }
        public static double[,] operator *(FITSImage a, double s) { return Apply(a, p => p * s); }
        public static double[,] operator /(FITSImage a, double s) { return Apply(a, p => p / s); }
    }
}
