/*
 * Reverses and applies the PDF stream filters, working stream to stream. Each method rewinds its
 * input to position 0, writes into a new MemoryStream and rewinds that stream before returning it,
 * so the caller can read the result from the start. Flate encoding, Flate decoding and ASCII85
 * decoding go to library coders. The predictor overload rebuilds PNG-filtered rows itself.
 */
using System;
using System.IO;
using RTE.Converters.CodeLib;
using RTE.Converters.CodeLib.Compress;

namespace RTE.Converters.Pdf
{
	/// <summary>
	/// Stream filters of PDF: each call reads its input from the start and returns a new stream.
	/// </summary>
	internal static class FilterCoding
	{
		/// <summary>zlib (RFC 1950) compression, the layout of FlateDecode.</summary>
		public static Stream FlateEncode(Stream input)
		{
			input.Position = 0;
			MemoryStream output = new MemoryStream();
			Zlib.Deflate(input, output);
			output.Position = 0;
			return output;
		}

		public static Stream FlateDecode(Stream input)
		{
			input.Position = 0;
			MemoryStream output = new MemoryStream();
			Zlib.Inflate(input, output);
			output.Position = 0;
			return output;
		}

		/// <summary>
		/// Undoes the PNG predictors (Predictor 10 to 15): each row starts with its filter type byte.
		/// </summary>
		public static Stream FlateDecode(Stream input, FlateDecodeParam param)
		{
			input.Position = 0;
			// bpp is the number of bytes per pixel, and it is never less than 1. With 3 colors of
			// 8 bits it is 3 and a row is (3*8*100+7)/8 = 300 bytes wide for 100 columns; with 1
			// color of 1 bit it is 1.
			int bpp = Math.Max(1, param.Colors * param.BitsPerComponent / 8);
			int rowLength = (param.Colors * param.BitsPerComponent * param.Columns + 7) / 8;
			// prior starts as all zeros, so the first row sees 0 for up and upLeft.
			byte[] prior = new byte[rowLength];
			byte[] row = new byte[rowLength];
			MemoryStream output = new MemoryStream();
			int type;
			while((type = input.ReadByte()) >= 0)
			{
				int read = 0, n;
				// A short last row is kept at whatever length it actually has.
				while(read < rowLength && (n = input.Read(row, read, rowLength - read)) > 0)
					read += n;
				for(int i = 0; i < read; i++)
				{
					int left = i >= bpp ? row[i - bpp] : 0;
					int up = prior[i];
					int upLeft = i >= bpp ? prior[i - bpp] : 0;
					switch(type)
					{
						// Byte addition wraps modulo 256. Type 0 and unknown types leave the row
						// as it is.
						case 1: row[i] += (byte)left; break;
						case 2: row[i] += (byte)up; break;
						case 3: row[i] += (byte)((left + up) / 2); break;
						case 4: row[i] += (byte)Paeth(left, up, upLeft); break;
					}
				}
				output.Write(row, 0, read);
				// Swapping the two buffers reuses them, so the decoded row becomes the next row's
				// prior.
				byte[] t = prior; prior = row; row = t;
			}
			output.Position = 0;
			return output;
		}

		private static int Paeth(int a, int b, int c)
		{
			int p = a + b - c;
			int pa = Math.Abs(p - a), pb = Math.Abs(p - b), pc = Math.Abs(p - c);
			if(pa <= pb && pa <= pc)
				return a;
			return pb <= pc ? b : c;
		}

		public static Stream ASCII85Decode(Stream input)
		{
			input.Position = 0;
			MemoryStream output = new MemoryStream();
			ASCII85.Decode(input, output);
			output.Position = 0;
			return output;
		}
	}
}
