namespace Xceed.Compression.Formats
{
    using System;
    using System.IO;

    /// <summary>
    /// Adds byte-array helpers on top of the compressed stream; every constructor passes 01 as the
    /// last base argument.
    /// </summary>
    internal class XceedCompressedStreamEx:XceedCompressedStream
    {
        /// <summary>
        /// Writes with the given method and level and passes false for the header flag.
        /// </summary>
        public XceedCompressedStreamEx(Stream inner, CompressionMethod method, CompressionLevel level)
            : base(inner, method, level, false, 01)
        {
            
        }

        /// <summary>
        /// Matches the Compress defaults, Deflated at Highest, so Decompress can read output made
        /// by the one-argument Compress.
        /// </summary>
        public XceedCompressedStreamEx(Stream inner)
            : base(inner, CompressionMethod.Deflated, CompressionLevel.Highest, false, 01)
        {
            
        }

        public XceedCompressedStreamEx(Stream inner, CompressionMethod method, CompressionLevel level, bool readHeader)
            : base(inner, method, level, readHeader, 01)
        {
            
        }
        
    

        /// <summary>
        /// Compress the entire contents of the buffer.
        /// </summary>
        /// <param name="buffer">The byte array to compress.</param>
        /// <returns>Compressed byte array.</returns>
        public static byte[] Compress(byte[] buffer)
        {
            // Checked before buffer.Length is read, so null gives ArgumentNullException rather
            // than NullReferenceException.
            if (buffer == null) throw new ArgumentNullException("buffer");
            return Compress(buffer, 0, buffer.Length, CompressionMethod.Deflated, CompressionLevel.Highest);
        }

        /// <summary>
        /// Compress the entire contents of the buffer, using the specified compression method and level.
        /// </summary>
        /// <param name="buffer">The byte array to compress.</param>
        /// <param name="method">The compression method that should be used.</param>
        /// <param name="level">The compression level to achieve (higher level = better compression but slower speed).</param>
        /// <returns>Compressed byte array.</returns>
        public static byte[] Compress(byte[] buffer, CompressionMethod method, CompressionLevel level)
        {
            if (buffer == null) throw new ArgumentNullException("buffer");
            return Compress(buffer, 0, buffer.Length, method, level);
        }

        /// <summary>
        /// Compress a portion of the buffer, using the specified offset, count, compression method and level.
        /// </summary>
        /// <param name="buffer">The byte array to compress.</param>
        /// <param name="offset">The location in the buffer to begin reading bytes to compress.</param>
        /// <param name="count">The number of bytes to compress.</param>
        /// <param name="method">The compression method that should be used.</param>
        /// <param name="level">The compression level to achieve (higher level = better compression but slower speed).</param>
        /// <returns>Compressed byte array.</returns>
        public static byte[] Compress(byte[] buffer, int offset, int count, CompressionMethod method, CompressionLevel level)
        {
            if (buffer == null) throw new ArgumentNullException("buffer");
            if (offset < 0) Utils.Exceptions.ThrowException.ThrowArgumentOutOfRangeException("offset", offset, "The offset parameter cannot be less than zero.");
            if (count < 0) Utils.Exceptions.ThrowException.ThrowArgumentOutOfRangeException("count", count, "The count parameter cannot be less than zero.");
            // Written as a subtraction so offset + count cannot overflow; offset 10 in a 16-byte
            // buffer allows count 0 through 6.
            if (count > (buffer.Length - offset)) Utils.Exceptions.ThrowException.ThrowArgumentOutOfRangeException("count", count, "The count parameter exceeds the buffer's remaining length after offset.");
            // An enum can hold any integer, so an undefined method value is rejected before any
            // stream is built.
            if (!Enum.IsDefined(typeof(CompressionMethod), method)) Utils.Exceptions.ThrowException.ThrowArgumentOutOfRangeException("method", method, "An attempt was made to use an unknown compression method.");
            // Left outside the using block on purpose, because the compressed data is still read
            // from it after compStream is disposed.
            MemoryStream buffStream = new MemoryStream();
            // Disposing compStream flushes the final compressed block, so ToArray must run only
            // after this block ends.
            using (XceedCompressedStreamEx compStream = new XceedCompressedStreamEx(buffStream, method, level))
            {
                compStream.Write(buffer, offset, count);
            }
            // ToArray still works on a closed MemoryStream; a count of zero still yields whatever
            // the stream writes for empty input.
            return buffStream.ToArray();
        }

        /// <summary>
        /// Decompress the entire contents of the buffer.
        /// </summary>
        /// <param name="buffer">The byte array to uncompress.</param>
        /// <returns>Uncompressed byte array.</returns>
        public static byte[] Decompress(byte[] buffer)
        {
            if (buffer == null) throw new ArgumentNullException("buffer");
            return Decompress(buffer, 0, buffer.Length);
        }

        /// <summary>
        /// Decompress a potion of the buffer, using the specified offset and count.
        /// </summary>
        /// <param name="buffer">The byte array to uncompress.</param>
        /// <param name="offset">The location in the buffer to begin reading bytes to uncompress.</param>
        /// <param name="count">The number of bytes to uncompress.</param>
        /// <returns>Uncompressed byte array.</returns>
        public static byte[] Decompress(byte[] buffer, int offset, int count)
        {
            if (buffer == null) throw new ArgumentNullException("buffer");
            if (offset < 0) Utils.Exceptions.ThrowException.ThrowArgumentOutOfRangeException("offset", offset, "The offset parameter cannot be less than zero.");
            if (count < 0) Utils.Exceptions.ThrowException.ThrowArgumentOutOfRangeException("count", count, "The count parameter cannot be less than zero.");
            if (count > (buffer.Length - offset)) Utils.Exceptions.ThrowException.ThrowArgumentOutOfRangeException("count", count, "The count parameter exceeds the buffer's remaining length after offset.");
            // Replaced once decoding finishes; if Read throws, nothing is returned.
            byte[] vReturnValue = new byte[0];
            // Wraps only the offset..offset+count range of the caller's array, so bytes outside it
            // are never read.
            using (MemoryStream buffStream = new MemoryStream(buffer, offset, count))
            {
                using (MemoryStream returnStream = new MemoryStream())
                {
                    // The method and level must match what was used to compress; data written with
                    // another method is not decoded here.
                    using (XceedCompressedStreamEx decompStream = new XceedCompressedStreamEx(buffStream))
                    {
                        byte[] inflBuffer = new byte[32786]; // 32k input buffer
                        int bytesRead = 0;
                        // Read returns 0 only at the end of the decompressed data, so each chunk
                        // is copied until then.
                        while ((bytesRead = decompStream.Read(inflBuffer, 0, inflBuffer.Length)) > 0)
                        {
                            returnStream.Write(inflBuffer, 0, bytesRead);
                        }
                    }
                    // Taken after the decompression stream is disposed and before returnStream is
                    // disposed.
                    vReturnValue = returnStream.ToArray();
                }
            }
            return vReturnValue;
        }
    }
}
