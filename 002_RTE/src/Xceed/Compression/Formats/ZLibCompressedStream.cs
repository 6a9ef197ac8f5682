/*
 * Compresses or decompresses a whole buffer in one call through an XceedCompressedStream with the
 * zlib header over a MemoryStream.
 */
namespace Xceed.Compression.Formats
{
    using System.IO;

    /// <summary>
    /// One-call zlib format (RFC 1950): header, deflate data and Adler-32 of the data.
    /// </summary>
    internal static class ZLibCompressedStream
    {
        public static byte[] Compress(byte[] buffer, int offset, int count, CompressionMethod method, CompressionLevel level)
        {
            MemoryStream result = new MemoryStream();
            using (XceedCompressedStream zlib = new XceedCompressedStream(result, method, level, true, 1))
            {
                zlib.Write(buffer, offset, count);
            }
            // Read after the using block, because disposing finishes the deflate data and Adler-32
            // trailer and closes result, whose ToArray still works once closed.
            return result.ToArray();
        }

        public static byte[] Decompress(byte[] buffer, int offset, int count)
        {
            MemoryStream result = new MemoryStream();
            using (XceedCompressedStream zlib = new XceedCompressedStream(new MemoryStream(buffer, offset, count), CompressionMethod.Deflated, CompressionLevel.Normal, true, 1))
            {
                // Copies until Read returns 0, at the end of the deflate data.
                zlib.CopyTo(result);
            }
            return result.ToArray();
        }
    }
}
