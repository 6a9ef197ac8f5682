namespace Xceed.Compression.Formats
{
    using System;
    using System.IO;
    using Xceed.Compression.CompressionEngine.Managed;

    /// <summary>
    /// Compresses what is written to it into the inner stream, or decompresses what is read from
    /// the inner stream, with the managed deflate engine. With header set the data is wrapped in a
    /// zlib header and Adler-32 trailer (RFC 1950), otherwise it is raw deflate (RFC 1951).
    /// Closing it ends the compressed data and closes the inner stream.
    /// </summary>
    internal class XceedCompressedStream : Stream
    {
        /// <summary>
        /// The last argument is passed as 1 by every caller and has no effect here.
        /// </summary>
        public XceedCompressedStream(Stream inner, CompressionMethod method, Xceed.Compression.CompressionLevel level, bool header, int reserved)
        {
            if (inner == null) throw new ArgumentNullException("inner");
            if (method == CompressionMethod.Deflated64) throw new NotSupportedException("Deflated64 is not supported.");
            m_inner = inner;
            m_level = (method == CompressionMethod.Stored) ? 0 : (int)level;
            m_header = header;
        }

        public override bool CanRead { get { return m_inner != null && !m_writing && m_inner.CanRead; } }
        public override bool CanWrite { get { return m_inner != null && (m_z == null || m_writing) && m_inner.CanWrite; } }
        public override bool CanSeek { get { return false; } }
        public override long Length { get { throw new NotSupportedException(); } }
        public override long Position { get { throw new NotSupportedException(); } set { throw new NotSupportedException(); } }
        public override long Seek(long offset, SeekOrigin origin) { throw new NotSupportedException(); }
        public override void SetLength(long value) { throw new NotSupportedException(); }

        public override void Write(byte[] buffer, int offset, int count)
        {
            if (m_z == null) Start(true);
            if (!m_writing) throw new NotSupportedException("The stream is being read.");
            OnData(buffer, offset, count);
            m_z.next_in = buffer;
            m_z.next_in_index = (uint)offset;
            m_z.avail_in = (uint)count;
            Deflate(FlushValue.Z_NO_FLUSH);
        }

        public override int Read(byte[] buffer, int offset, int count)
        {
            if (m_z == null) Start(false);
            if (m_writing) throw new NotSupportedException("The stream is being written.");
            int done = 0;
            while (count > 0 && !m_ended)
            {
                // The inflater may still hold output when the input has run out.
                bool more = m_z.avail_in != 0 || Fill();
                m_z.next_out = buffer;
                m_z.next_out_index = (uint)offset;
                m_z.avail_out = (uint)count;
                ReturnCode rc = XZLib.Inflate(ref m_z, FlushValue.Z_NO_FLUSH);
                int n = count - (int)m_z.avail_out;
                OnData(buffer, offset, n);
                offset += n;
                count -= n;
                done += n;
                if (n == 0 && !more) break;
                if (rc == ReturnCode.Z_STREAM_END)
                {
                    m_ended = true;
                    OnEnd(false);
                }
                else if (rc != ReturnCode.Z_OK && rc != ReturnCode.Z_BUF_ERROR)
                    throw new InvalidDataException(m_z.msg);
            }
            return done;
        }

        public override void Flush()
        {
            if (m_writing && !m_ended) Deflate(FlushValue.Z_SYNC_FLUSH);
            if (m_inner != null) m_inner.Flush();
        }

        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing && m_inner != null)
                {
                    if (m_writing)
                    {
                        m_z.avail_in = 0;
                        Deflate(FlushValue.Z_FINISH);
                        XZLib.DeflateEnd(m_z);
                        m_ended = true;
                        OnEnd(true);
                    }
                    else if (m_z != null)
                        XZLib.InflateEnd(ref m_z);
                    m_inner.Close();
                }
            }
            finally
            {
                m_inner = null;
                base.Dispose(disposing);
            }
        }

        /// <summary>
        /// Called once before the first compressed byte is written or read.
        /// </summary>
        protected virtual void OnStart(bool writing) { }

        /// <summary>
        /// Called with each run of uncompressed data written or read.
        /// </summary>
        protected virtual void OnData(byte[] buffer, int offset, int count) { }

        /// <summary>
        /// Called once after the last compressed byte was written or read.
        /// </summary>
        protected virtual void OnEnd(bool writing) { }

        protected Stream InnerStream { get { return m_inner; } }

        /// <summary>
        /// Next byte of the inner stream after the compressed data read so far, -1 at its end.
        /// </summary>
        protected int ReadInnerByte()
        {
            if (m_z.avail_in == 0 && !Fill()) return -1;
            m_z.avail_in--;
            return m_buf[m_z.next_in_index++];
        }

        private void Start(bool writing)
        {
            if (m_inner == null) throw new ObjectDisposedException(GetType().Name);
            m_z = new z_stream_s();
            m_writing = writing;
            int windowBits = m_header ? 15 : -15;
            ReturnCode rc = writing
                ? XZLib.DeflateInit2(m_z, m_level, 8, windowBits, 8, CompressionStrategy.Z_DEFAULT_STRATEGY)
                : XZLib.InflateInit2(ref m_z, 8, windowBits);
            if (rc != ReturnCode.Z_OK) throw new InvalidOperationException(m_z.msg);
            m_z.next_in = m_buf;
            OnStart(writing);
        }

        private bool Fill()
        {
            int n = m_inner.Read(m_buf, 0, m_buf.Length);
            m_z.next_in = m_buf;
            m_z.next_in_index = 0;
            m_z.avail_in = (uint)Math.Max(n, 0);
            return n > 0;
        }

        /// <summary>
        /// Runs the deflater until the input is used up (and, when finishing, the stream ended),
        /// writing its output to the inner stream.
        /// </summary>
        private void Deflate(FlushValue flush)
        {
            byte[] output = m_buf; // only read input uses it
            while (true)
            {
                m_z.next_out = output;
                m_z.next_out_index = 0;
                m_z.avail_out = (uint)output.Length;
                ReturnCode rc = XZLib.Deflate(m_z, flush);
                if (rc != ReturnCode.Z_OK && rc != ReturnCode.Z_STREAM_END && rc != ReturnCode.Z_BUF_ERROR)
                    throw new IOException(m_z.msg);
                m_inner.Write(output, 0, output.Length - (int)m_z.avail_out);
                if (flush == FlushValue.Z_FINISH ? rc != ReturnCode.Z_OK : m_z.avail_out != 0)
                    return;
            }
        }

        private Stream m_inner;
        private readonly int m_level;
        private readonly bool m_header;
        private readonly byte[] m_buf = new byte[32768];
        private z_stream_s m_z;
        private bool m_writing;
        private bool m_ended;
    }
}
