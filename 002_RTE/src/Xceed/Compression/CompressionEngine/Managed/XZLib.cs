/*
 * Thin entry points for the managed engine: the deflate functions forward to XDeflate and the
 * inflate functions to XInflate. DeflateInit and InflateInit fill in defaults of method 8 and a
 * 15-bit window, and DeflateInit also uses memory level 8 and the default strategy. Adler32
 * computes the running checksum over uncompressed bytes.
 */
namespace Xceed.Compression.CompressionEngine.Managed
{
	internal class XZLib
	{

		/// <summary>
		/// Values shared by the header parser and the init functions; PRESET_DICT is tested as a
		/// bit of the zlib flag byte.
		/// </summary>
		internal enum Constant
		{
			Z_DEFLATED = 8,
			Z_DEFLATED64 = 9,
			/* 32 KB LZ77 window */
			MAX_WBITS = 15,
			/* 64 KB LZ77 window */
			MAX_WBITS64 = 16,
			DEF_WBITS = MAX_WBITS,
			PRESET_DICT = 0x20,
			MAX_MEM_LEVEL = 9,
			DEF_MEM_LEVEL = 8,
		};

		//--------
		internal static ReturnCode DeflateInit(
			z_stream_s strm,
			int level)
		{
			return DeflateInit2(strm, level, (int)XZLib.Constant.Z_DEFLATED, (int)XZLib.Constant.MAX_WBITS, (int)XZLib.Constant.DEF_MEM_LEVEL,
				CompressionStrategy.Z_DEFAULT_STRATEGY);
		}
		//--------

		//--------
		internal static ReturnCode Deflate(
			z_stream_s strm,
			FlushValue flush)
		{
			return XDeflate.deflate(strm, flush);
		}
		//--------

		//--------
		internal static ReturnCode DeflateEnd(
			z_stream_s strm)
		{
			return XDeflate.deflateEnd(strm);
		}
		//--------

		//--------
		internal static ReturnCode InflateInit(ref z_stream_s strm)
		{
			// A positive window of 15 means InflateInit expects a zlib header and trailer.
			return InflateInit2(ref strm, (int)XZLib.Constant.Z_DEFLATED, (int)XZLib.Constant.MAX_WBITS);
		}
		//--------

		//--------
		internal static ReturnCode Inflate(ref z_stream_s z,
														 FlushValue f)
		{
			return XInflate.inflate(ref z, f);
		}
		//--------

		//--------
		internal static ReturnCode InflateEnd(ref z_stream_s z)
		{
			return XInflate.InflateEnd(ref z);
		}

		//--------
		internal static ReturnCode DeflateInit2(
				 z_stream_s strm,
				 int level,
				 int method,
				 int windowBits,
				 int memLevel,
				 CompressionStrategy strategy)
		{
			return XDeflate.DeflateInit(strm, level, method, windowBits, memLevel, strategy);
		}
		//--------

		//--------
		internal static ReturnCode DeflateReset(z_stream_s strm)
		{
			return XDeflate.deflateReset(strm);
		}
		//--------

		//--------
		internal static ReturnCode DeflateParams(
				 z_stream_s strm,
				 int level,
				 CompressionStrategy strategy)
		{
			return XDeflate.deflateParams(strm, level, strategy);
		}
		//--------

		//--------
		internal static ReturnCode InflateInit2(ref z_stream_s strm,
									int method,
									int windowBits)
		{
			return XInflate.InflateInit(ref strm, method, windowBits);
		}
		//--------

		//--------
		internal static ReturnCode InflateReset(ref z_stream_s strm)
		{
			return XInflate.InflateReset(ref strm);
		}
		//--------

		//--------
		internal static uint Adler32(uint adler, byte[] buf, uint startindex, uint len)
		{
			// The running value holds s2 in its high 16 bits and s1 in its low 16. Starting from 1
			// and adding bytes 1 and 2 gives s1 = 4 and s2 = 6, so the result is 0x00060004.
			uint s1 = (uint)(adler & 0xffff);
			uint s2 = (uint)((adler >> 16) & 0xffff);

			// A null buffer returns 1, the starting value of the checksum, whatever adler was
			// passed.
			if (buf == null)
				return 1;

			while (len > 0)
			{
				// Chunks of at most 5552 bytes keep s2 from overflowing 32 bits before the modulo
				// is applied.
				uint tmp = (len < 5552 ? len : 5552);

				len -= tmp;

				// Handles sixteen bytes per pass; the loop below takes the remainder of fewer than
				// 16.
				while (tmp >= 16)
				{
					s1 += buf[startindex++]; s2 += s1;
					s1 += buf[startindex++]; s2 += s1;
					s1 += buf[startindex++]; s2 += s1;
					s1 += buf[startindex++]; s2 += s1;
					s1 += buf[startindex++]; s2 += s1;
					s1 += buf[startindex++]; s2 += s1;
					s1 += buf[startindex++]; s2 += s1;
					s1 += buf[startindex++]; s2 += s1;
					s1 += buf[startindex++]; s2 += s1;
					s1 += buf[startindex++]; s2 += s1;
					s1 += buf[startindex++]; s2 += s1;
					s1 += buf[startindex++]; s2 += s1;
					s1 += buf[startindex++]; s2 += s1;
					s1 += buf[startindex++]; s2 += s1;
					s1 += buf[startindex++]; s2 += s1;
					s1 += buf[startindex++]; s2 += s1;

					tmp -= 16;
				}

				if (tmp != 0)
				{
					// Do small segment of data
					do
					{
						s1 += buf[startindex++]; s2 += s1;
					} while (--tmp != 0);
				}

				// 65521 is the largest prime below 65536; reducing after each chunk keeps both
				// sums below it.
				s1 %= 65521;
				s2 %= 65521;
			}

			return (uint)((s2 << 16) |
				s1);
		}
		//--------
	}
}
