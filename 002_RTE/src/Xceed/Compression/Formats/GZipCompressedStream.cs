/*
 * Frames the base class's raw deflate data as gzip. OnStart writes or parses the header, OnData
 * keeps a running CRC-32 and length of the uncompressed bytes, and OnEnd writes or checks the
 * trailer. When reading, header and trailer bytes come through ReadInnerByte from the same buffer
 * the inflater uses.
 */
namespace Xceed.Compression.Formats
{
    using System;
    using System.IO;

    /// <summary>
    /// gzip format (RFC 1952): a header, raw deflate data, then the CRC-32 and size of the
    /// uncompressed data. Closing a written stream writes the trailer; reading checks it.
    /// </summary>
    internal class GZipCompressedStream : XceedCompressedStream
    {
        public GZipCompressedStream(Stream inner)
            : this(inner, CompressionLevel.Normal)
        {
        }

        /// <summary>
        /// Passing header as false gives raw deflate, so this class alone writes and reads the gzip
        /// framing.
        /// </summary>
        public GZipCompressedStream(Stream inner, CompressionLevel level)
            : base(inner, CompressionMethod.Deflated, level, false, 1)
        {
        }

        protected override void OnStart(bool writing)
        {
            if (writing)
            {
                // magic, deflate, no flags, no time, no extra flags, unknown system
                InnerStream.Write(new byte[] { 0x1f, 0x8b, 8, 0, 0, 0, 0, 0, 0, 255 }, 0, 10);
                return;
            }
            if (ReadInnerByte() != 0x1f || ReadInnerByte() != 0x8b || ReadInnerByte() != 8)
                throw new InvalidDataException("Not gzip data.");
            int flags = ReadInnerByte();
            // Skips MTIME (4 bytes), XFL and OS, which completes the fixed 10 bytes after the
            // flags byte.
            Skip(6);
            // XLEN is little-endian: `<<` binds tighter than `|`, and the low byte is read first.
            if ((flags & 4) != 0) Skip(ReadInnerByte() | ReadInnerByte() << 8); // FEXTRA
            if ((flags & 8) != 0) while (ReadInnerByte() > 0) ; // FNAME
            if ((flags & 16) != 0) while (ReadInnerByte() > 0) ; // FCOMMENT
            if ((flags & 2) != 0) Skip(2); // FHCRC
        }

        protected override void OnData(byte[] buffer, int offset, int count)
        {
            // Inverting before and after lets runs chain, so the CRC of two runs fed in turn
            // equals that of their concatenation. The first run starts from ~0 = 0xFFFFFFFF.
            uint c = ~m_crc;
            for (int i = offset; i < offset + count; i++)
                c = CrcTable[(c ^ buffer[i]) & 0xff] ^ (c >> 8);
            m_crc = ~c;
            // Wraps modulo 2^32, as the gzip size field does.
            m_size += (uint)count;
        }

        protected override void OnEnd(bool writing)
        {
            if (writing)
            {
                byte[] trailer = new byte[8];
                for (int i = 0; i < 4; i++)
                {
                    // Both fields are little-endian: a size of 300 (0x12C) is written as 2C 01 00
                    // 00.
                    trailer[i] = (byte)(m_crc >> (8 * i));
                    trailer[4 + i] = (byte)(m_size >> (8 * i));
                }
                InnerStream.Write(trailer, 0, 8);
                return;
            }
            uint crc = 0, size = 0;
            for (int i = 0; i < 4; i++) crc |= (uint)(ReadInnerByte() & 0xff) << (8 * i);
            for (int i = 0; i < 4; i++) size |= (uint)(ReadInnerByte() & 0xff) << (8 * i);
            if (crc != m_crc || size != m_size)
                throw new InvalidDataException("The gzip checksum does not match.");
        }

        private void Skip(int count)
        {
            while (count-- > 0) ReadInnerByte();
        }

        private static readonly uint[] CrcTable = MakeCrcTable();

        private static uint[] MakeCrcTable()
        {
            uint[] table = new uint[256];
            for (uint n = 0; n < 256; n++)
            {
                uint c = n;
                for (int k = 0; k < 8; k++)
                    c = (c & 1) != 0 ? 0xedb88320 ^ (c >> 1) : c >> 1;
                table[n] = c;
            }
            return table;
        }

        private uint m_crc;
        private uint m_size;
    }
}
