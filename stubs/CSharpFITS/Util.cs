// Stands in for CSharpFITS's nom.tam.util.BufferedDataStream: a buffered output stream that FITS HDUs are written to.
using System;
using System.IO;

namespace nom.tam.util
{
    public class BufferedDataStream : IDisposable
    {
        readonly BufferedStream buffer;

        public BufferedDataStream(Stream s) { buffer = new BufferedStream(s, 28800); }

        public void Write(byte[] data, int offset, int count) { buffer.Write(data, offset, count); }
        public void Flush() { buffer.Flush(); }
        /// <summary>Flushes and closes the underlying stream.</summary>
        public void Close() { buffer.Flush(); buffer.Close(); }
        public void Dispose() { Close(); }
    }
}
