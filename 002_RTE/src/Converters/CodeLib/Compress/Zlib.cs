/*
 * Wraps compressed data in a zlib container: a two-byte header from ZlibStream, the compressed
 * body, and a big-endian Adler-32 of the uncompressed bytes. When writing, the checksum covers the
 * input range the compressor consumed. When reading, it covers the output range just produced, and
 * ReadFooter compares it with the stored value, so Checksum must be set before ReadFooter runs.
 */
using System;
using System.IO;

namespace RTE.Converters.CodeLib.Compress
{
	internal class Zlib
	{
		public Zlib()
		{
		}

		public static void Deflate(Stream input, Stream output)
		{
			BinaryWriter writer = new BinaryWriter(output);
			ZlibStream zlibstream = ZlibStream.DeflateStream();
			
			zlibstream.WriteHeader(writer);
			
			RTE.Converters.CodeLib.Compress.Deflate.Compress(input, output);
			
			// The checksum covers the input from offset 0 up to where compression stopped.
			zlibstream.Checksum = Adler32.Compute(input, 0, (int)input.Position);
			zlibstream.WriteFooter(writer);
			writer.Flush();
		}

		public static void Inflate (Stream input, Stream output)
		{
			BinaryReader reader = new BinaryReader(input);
			ZlibStream zlibStream = new ZlibStream();
			zlibStream.ReadHeader(reader);
			// The starting output position is recorded, so the checksum covers only the bytes this
			// call writes.
			long position = output.Position;
			// Only method 8, deflate, is accepted.
			if(zlibStream.CompressMethod == 8)
			{
				RTE.Converters.CodeLib.Compress.Deflate.Decompress(input, output);
			}
			else
			{
				throw new Exception("Unknown Compression Method: " + zlibStream.CompressMethod);
			}

			int count = (int)(output.Position - position);
			zlibStream.Checksum = Adler32.Compute(output, position, count);
			
			zlibStream.ReadFooter(reader);
		}

		public static byte[] Decode(Stream input)
		{
			MemoryStream output = new MemoryStream();
			Inflate(input, output);
			return output.ToArray();
		}

		public static void Deflate(Stream input, Stream output, CompressionOption level)
		{
			Compress(input, output, CompressionMethod.Deflate, level);
		}
		
		public static void Compress(Stream input, Stream output, 
													CompressionMethod method, 
													CompressionOption level)
		{
			BinaryWriter writer = new BinaryWriter(output);
			ZlibStream zlibstream = ZlibStream.DeflateStream();

			// The header's method field carries the CompressionMethod value, and Decompress reads
			// it back to choose the decoder.
			zlibstream.CompressMethod = (int)method;
			zlibstream.WriteHeader(writer);

			// The starting input position is kept, so the checksum covers exactly the bytes the
			// compressor read.
			long position = input.Position;
			Native.Compress(input, output, method, level);
			
			zlibstream.Checksum = Adler32.Compute(input, 
													position,
													(int)(input.Position - position));

			zlibstream.WriteFooter(writer);
			writer.Flush();
		}

		public static void Decompress (Stream input, Stream output)
		{
			BinaryReader reader = new BinaryReader(input);
			ZlibStream zlibStream = new ZlibStream();
			zlibStream.ReadHeader(reader);
			long position = output.Position;
			
			CompressionMethod method = (CompressionMethod)zlibStream.CompressMethod;
			Native.Decompress(input, output, method);

			int count = (int)(output.Position - position);
			zlibStream.Checksum = Adler32.Compute(output, position, count);

			zlibStream.ReadFooter(reader);
		}

	}
}
