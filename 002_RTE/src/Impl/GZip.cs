/*
 * Wraps the gzip stream classes in helpers that compress or decompress byte arrays and streams,
 * handing back the input unchanged whenever an error occurs.
 */
using System;
using System.IO;
using System.Runtime.CompilerServices;

[assembly: InternalsVisibleTo("RTE.Tests")]

namespace RTE.Impl
{
	internal class GZip
	{
		public GZip()
		{
		}
		/// <summary>
		/// If wrapping fails, the input stream itself is returned uncompressed; a null argument
		/// therefore yields null.
		/// </summary>
		public static Stream CreateGZipStream(Stream innerstream)
		{
			try
			{
				if (innerstream == null) 
					throw new ArgumentNullException("innerstream");

				return new GZipOutputStream(innerstream);
			}
			catch
			{
			}

			return innerstream;
		}
		//--- Gzip methods 
		public static byte [] Zip(byte[] data)
		{
			try
			{
				MemoryStream ms = new MemoryStream();
				// Disposing the gzip stream before ToArray writes out its closing data, so the
				// array holds complete output.
				using(GZipOutputStream gzos = new GZipOutputStream(ms))
				{
					gzos.Write(data, 0, data.Length);
				}	
				return ms.ToArray();
			}
			catch
			{
			}

			return data;
		}
		public static byte [] Unzip(byte[] data)
		{
			try
			{
				using(GZipInputStream gzu = new GZipInputStream(new MemoryStream(data)))
				{
					MemoryStream ms = new MemoryStream();
					while(true)
					{
						byte[] buffer = new byte[data.Length*2];
						int i = gzu.Read(buffer, 0, buffer.Length);
						if(i == 0)
							break;
						ms.Write(buffer, 0, i);
						// A short read is not taken as the end of data; reading goes on until
						// Read returns zero.
					}
					return ms.ToArray();
				}
			}
			catch
			{
			}

			return data;
		}
	}
}
