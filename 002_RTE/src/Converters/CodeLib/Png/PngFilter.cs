using System.IO;

namespace RTE.Converters.CodeLib.Png
{
	internal class PngFilter
	{
		/// <summary>
		/// Writes each scanline of width pixels with the Up filter: its type byte, then each byte
		/// minus the byte above it.
		/// </summary>
		public static void Encode(Stream input, Stream output, int bytesPerPixel, int width)
		{
			int rowLength = bytesPerPixel * width;
			byte[] prior = new byte[rowLength];
			byte[] row = new byte[rowLength];
			byte[] line = new byte[rowLength + 1];
			line[0] = (byte)FilterType.Up;
			int n;
			while ((n = input.Read(row, 0, rowLength)) > 0)
			{
				System.Array.Clear(row, n, rowLength - n);
				for (int i = 0; i < rowLength; i++)
					line[i + 1] = (byte)(row[i] - prior[i]);
				output.Write(line, 0, line.Length);
				byte[] t = prior; prior = row; row = t;
			}
		}
	}
}
