// Stands in for CSharpFITS's nom.tam.fits.Fits and its HDUs: reads the HDUs of a FITS file (header cards in
// 2880-byte blocks, big-endian data), gives image data as nested arrays and binary-table columns as arrays,
// and writes HDUs back.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using nom.tam.util;

[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("MyFITS")]

namespace nom.tam.fits
{
    public class Fits
    {
        readonly List<BasicHDU> hdus = new List<BasicHDU>();
        bool atEnd;

        public Fits(string path) : this(new FileStream(path, FileMode.Open, FileAccess.Read, FileShare.Read)) { }

        public Fits(Stream s) { Stream = s; }

        /// <summary>The stream the HDUs are read from.</summary>
        public Stream Stream { get; private set; }

        /// <summary>Reads the next HDU from the stream; null at the end of the file.</summary>
        public BasicHDU ReadHDU()
        {
            if (atEnd) return null;
            var h = BasicHDU.Read(Stream);
            if (h == null) atEnd = true; else hdus.Add(h);
            return h;
        }

        /// <summary>HDU n (0 = primary), reading as far as needed; null if the file has fewer.</summary>
        public BasicHDU GetHDU(int n)
        {
            while (hdus.Count <= n && ReadHDU() != null) { }
            return n < hdus.Count ? hdus[n] : null;
        }

        /// <summary>Writes every HDU of the file (the rest is read first).</summary>
        public void Write(BufferedDataStream s)
        {
            while (ReadHDU() != null) { }
            foreach (var h in hdus) h.Write(s);
            s.Flush();
        }

        public void Close() { Stream.Close(); }
    }

    public class BasicHDU
    {
        public Header Header { get; protected set; }
        /// <summary>The data unit as in the file (big-endian, without padding).</summary>
        protected byte[] RawData;

        internal static BasicHDU Read(Stream s)
        {
            var header = new Header();
            var block = new byte[2880];
            bool end = false, first = true;
            while (!end)
            {
                int got = ReadFully(s, block);
                if (got == 0 && first) return null;
                if (got < 2880) throw new EndOfStreamException("Truncated FITS header");
                string text = Encoding.ASCII.GetString(block);
                for (int i = 0; i < 36 && !end; i++)
                {
                    string card = text.Substring(i * 80, 80);
                    if (card.Substring(0, 8).TrimEnd() == "END") end = true;
                    else header.AddCard(new HeaderCard(card));
                }
                first = false;
            }
            long size = DataSize(header);
            var data = new byte[size];
            if (ReadFully(s, data) < size) throw new EndOfStreamException("Truncated FITS data unit");
            long pad = (2880 - size % 2880) % 2880;
            if (pad > 0) ReadFully(s, new byte[pad]);
            string xt = (header.GetStringValue("XTENSION") ?? "").Trim().ToUpperInvariant();
            BasicHDU hdu = header.ContainsKey("SIMPLE") || xt == "IMAGE" ? new ImageHDU()
                         : xt == "BINTABLE" ? new BinaryTableHDU() : new BasicHDU();
            hdu.Header = header; hdu.RawData = data;
            return hdu;
        }

        static long DataSize(Header h)
        {
            int naxis = h.GetIntValue("NAXIS", 0);
            if (naxis == 0) return 0;
            long n = 1;
            for (int i = 1; i <= naxis; i++) n *= h.GetLongValue("NAXIS" + i, 0);
            if (h.ContainsKey("XTENSION")) n = h.GetLongValue("GCOUNT", 1) * (h.GetLongValue("PCOUNT", 0) + n);
            return n * Math.Abs(h.GetIntValue("BITPIX", 8)) / 8;
        }

        static int ReadFully(Stream s, byte[] buf)
        {
            int got = 0;
            while (got < buf.Length) { int k = s.Read(buf, got, buf.Length - got); if (k <= 0) break; got += k; }
            return got;
        }

        /// <summary>Writes header and data, each padded to 2880-byte blocks.</summary>
        public void Write(BufferedDataStream s)
        {
            var hb = Header.ToBytes();
            s.Write(hb, 0, hb.Length);
            if (RawData == null || RawData.Length == 0) return;
            s.Write(RawData, 0, RawData.Length);
            int pad = (2880 - RawData.Length % 2880) % 2880;
            if (pad > 0) s.Write(new byte[pad], 0, pad);
        }

        /// <summary>Reads element i of a big-endian array of the given FITS type (BITPIX-like code) at offset.</summary>
        internal static object ReadValue(byte[] d, long offset, int bitpix)
        {
            switch (bitpix)
            {
                case 8: return d[offset];
                case 16: return (short)(d[offset] << 8 | d[offset + 1]);
                case 32: return (int)BigEndian(d, offset, 4);
                case 64: return (long)BigEndian(d, offset, 8);
                case -32: return BitConverter.ToSingle(BitConverter.GetBytes((int)BigEndian(d, offset, 4)), 0);
                case -64: return BitConverter.Int64BitsToDouble((long)BigEndian(d, offset, 8));
                default: throw new NotSupportedException("BITPIX " + bitpix);
            }
        }

        static ulong BigEndian(byte[] d, long o, int n)
        {
            ulong v = 0;
            for (int i = 0; i < n; i++) v = v << 8 | d[o + i];
            return v;
        }

        internal static Type ElementType(int bitpix)
        {
            switch (bitpix)
            {
                case 8: return typeof(byte);
                case 16: return typeof(short);
                case 32: return typeof(int);
                case 64: return typeof(long);
                case -32: return typeof(float);
                case -64: return typeof(double);
                default: throw new NotSupportedException("BITPIX " + bitpix);
            }
        }
    }

    public class ImageHDU : BasicHDU
    {
        object kernel;

        /// <summary>
        /// The raw pixel values (no BSCALE/BZERO) as nested arrays of the BITPIX type, slowest axis first:
        /// [NAXIS2][NAXIS1] for a 2-axis image, [NAXIS3][NAXIS2][NAXIS1] for a 3-axis one.
        /// </summary>
        public object Kernel
        {
            get
            {
                if (kernel != null) return kernel;
                int naxis = Header.GetIntValue("NAXIS", 0), bitpix = Header.GetIntValue("BITPIX", 8);
                if (naxis == 0) return null;
                var dims = new int[naxis];
                for (int i = 0; i < naxis; i++) dims[i] = Header.GetIntValue("NAXIS" + (naxis - i), 0);
                long pos = 0;
                return kernel = Build(dims, 0, bitpix, ref pos);
            }
        }

        Array Build(int[] dims, int level, int bitpix, ref long pos)
        {
            if (level == dims.Length - 1)
            {
                var row = Array.CreateInstance(ElementType(bitpix), dims[level]);
                int n = dims[level] * Math.Abs(bitpix) / 8;
                Buffer.BlockCopy(Swapped(RawData, pos, n, Math.Abs(bitpix) / 8), 0, row, 0, n);
                pos += n;
                return row;
            }
            Type t = ElementType(bitpix);
            for (int l = level + 1; l < dims.Length; l++) t = t.MakeArrayType();
            var a = Array.CreateInstance(t, dims[level]);
            for (int i = 0; i < dims[level]; i++) a.SetValue(Build(dims, level + 1, bitpix, ref pos), i);
            return a;
        }

        /// <summary>All pixels as raw values (no BSCALE/BZERO), NAXIS1 fastest.</summary>
        internal double[] ToDoubles()
        {
            int bitpix = Header.GetIntValue("BITPIX", 8), bytes = Math.Abs(bitpix) / 8;
            var typed = Array.CreateInstance(ElementType(bitpix), RawData.Length / bytes);
            Buffer.BlockCopy(Swapped(RawData, 0, RawData.Length, bytes), 0, typed, 0, RawData.Length);
            var d = new double[typed.Length];
            switch (bitpix)
            {
                case 8: { var t = (byte[])typed; for (int i = 0; i < d.Length; i++) d[i] = t[i]; break; }
                case 16: { var t = (short[])typed; for (int i = 0; i < d.Length; i++) d[i] = t[i]; break; }
                case 32: { var t = (int[])typed; for (int i = 0; i < d.Length; i++) d[i] = t[i]; break; }
                case 64: { var t = (long[])typed; for (int i = 0; i < d.Length; i++) d[i] = t[i]; break; }
                case -32: { var t = (float[])typed; for (int i = 0; i < d.Length; i++) d[i] = t[i]; break; }
                default: return (double[])typed;
            }
            return d;
        }

        /// <summary>A new image HDU of a header and its big-endian data.</summary>
        internal static ImageHDU Create(Header h, byte[] data) { return new ImageHDU { Header = h, RawData = data }; }

        /// <summary>n bytes from offset, each element of the given size turned from big- to machine byte order.</summary>
        internal static byte[] Swapped(byte[] d, long offset, int n, int size)
        {
            var b = new byte[n];
            Array.Copy(d, offset, b, 0, n);
            if (size > 1 && BitConverter.IsLittleEndian) for (int i = 0; i < n; i += size) Array.Reverse(b, i, size);
            return b;
        }
    }

    public class BinaryTableHDU : BasicHDU
    {
        public int NRows { get { return Header.GetIntValue("NAXIS2", 0); } }

        /// <summary>
        /// The column whose TTYPE is name: a 1-D array of the column type (float[], double[], int[], short[], long[],
        /// byte[], bool[], string[] for 'A'), or an array of such arrays when the repeat count is above 1.
        /// Null if there is no such column.
        /// </summary>
        public object GetColumn(string name)
        {
            int nf = Header.GetIntValue("TFIELDS", 0), rowLen = Header.GetIntValue("NAXIS1", 0), offset = 0;
            for (int c = 1; c <= nf; c++)
            {
                string form = (Header.GetStringValue("TFORM" + c) ?? "").Trim().ToUpperInvariant();
                int k = 0;
                while (k < form.Length && char.IsDigit(form[k])) k++;
                int repeat = k > 0 ? int.Parse(form.Substring(0, k)) : 1;
                char type = k < form.Length ? form[k] : 'A';
                int width = Width(type);
                int size = type == 'X' ? (repeat + 7) / 8 : repeat * width;
                if (string.Equals((Header.GetStringValue("TTYPE" + c) ?? "").Trim(), name, StringComparison.OrdinalIgnoreCase))
                    return Column(type, repeat, width, offset, rowLen);
                offset += size;
            }
            return null;
        }

        object Column(char type, int repeat, int width, int offset, int rowLen)
        {
            int n = NRows;
            if (type == 'A')
            {
                var s = new string[n];
                for (int r = 0; r < n; r++) s[r] = Encoding.ASCII.GetString(RawData, r * rowLen + offset, repeat).TrimEnd('\0', ' ');
                return s;
            }
            int bitpix = type == 'B' ? 8 : type == 'I' ? 16 : type == 'J' ? 32 : type == 'K' ? 64 : type == 'E' ? -32 : type == 'D' ? -64 : 0;
            Type et = type == 'L' ? typeof(bool) : bitpix != 0 ? ElementType(bitpix) : throw new NotSupportedException("TFORM " + type);
            Func<long, object> read = o => type == 'L' ? (object)(RawData[o] == (byte)'T') : ReadValue(RawData, o, bitpix);
            if (repeat == 1)
            {
                var a = Array.CreateInstance(et, n);
                for (int r = 0; r < n; r++) a.SetValue(read((long)r * rowLen + offset), r);
                return a;
            }
            var outer = Array.CreateInstance(et.MakeArrayType(), n);
            for (int r = 0; r < n; r++)
            {
                var a = Array.CreateInstance(et, repeat);
                for (int i = 0; i < repeat; i++) a.SetValue(read((long)r * rowLen + offset + i * width), i);
                outer.SetValue(a, r);
            }
            return outer;
        }

        static int Width(char t)
        {
            switch (t)
            {
                case 'L': case 'B': case 'A': return 1;
                case 'I': return 2;
                case 'J': case 'E': return 4;
                case 'K': case 'D': case 'C': case 'P': return 8;
                case 'M': case 'Q': return 16;
                default: return 0;
            }
        }
    }
}
