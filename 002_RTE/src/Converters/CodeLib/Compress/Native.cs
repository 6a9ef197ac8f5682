/*
 * Routes compression and decompression to Deflate or Lzw according to the CompressionMethod value.
 * Only Deflate receives the level, and any other method throws.
 */
using System;
using System.IO;

namespace RTE.Converters.CodeLib.Compress
{
	internal class Native
	{
		public Native()
		{
		}

		public static void Compress(Stream input, Stream output, CompressionMethod method, CompressionOption level)
		{	
			switch (method)
			{
				case CompressionMethod.Deflate:
					Deflate.Compress(input, output, level);
					break;
				case CompressionMethod.Lzw:
					Lzw.Encode(input, output);
					break;
				default:
					throw new Exception("Unknown Compression Method: " + method);
			}
		}

		public static void Decompress(Stream input, Stream output, CompressionMethod method)
		{
			switch (method)
			{
				case CompressionMethod.Deflate:
					Deflate.Decompress(input, output);
					break;
				case CompressionMethod.Lzw:
					Lzw.Decode(input, output);
					break;
				default:
					throw new Exception("Unknown Compression Method: " + method);
			}
		}
	}
}
