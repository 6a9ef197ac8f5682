/*
 * Decodes a zlib-wrapped or raw deflate stream. InflateInit checks the method and window bits,
 * creates the per-stream state and the block decoder, and then calls InflateReset to pick the
 * first mode. inflate is a resumable state machine over that state, which is kept in z.state. It
 * parses the two header bytes and an optional dictionary id, hands block data to InfBlock, then
 * reads the four-byte trailer check and compares it. Each call uses only the bytes available, so
 * the caller refills next_in and calls again. Once InflateEnd clears z.state, InflateReset,
 * InflateEnd and inflate return Z_STREAM_ERROR.
 */
using System.Diagnostics;

namespace Xceed.Compression.CompressionEngine.Managed
{
	internal class XInflate
	{
		//--------
		internal enum inflate_mode
		{
			METHOD = 0,	// waiting for method byte
			FLAG = 1,	// waiting for flag byte
			DICT4 = 2,	// four dictionary check bytes to go
			DICT3 = 3,	// three dictionary check bytes to go
			DICT2 = 4,	// two dictionary check bytes to go
			DICT1 = 5,	// one dictionary check byte to go
			DICT0 = 6,	// waiting for inflateSetDictionary
			BLOCKS = 7,	// decompressing blocks
			CHECK4 = 8,	// four check bytes to go
			CHECK3 = 9,	// three check bytes to go
			CHECK2 = 10,  // two check bytes to go
			CHECK1 = 11,  // one check byte to go
			DONE = 12,	// finished check, done
			BAD = 13		// got an error--stay here
		};
		//--------

		//--------
		internal class internal_state : Managed.internal_state
		{
			// mode
			internal inflate_mode mode;     // current inflate mode
			// mode dependent information
			internal uint method;        // if FLAGS, method byte
			// if CHECK, check values to compare
			internal uint was;	// computed check value
			/// <summary>
			/// Both the dictionary id and the trailer check are filled big-endian, one byte per
			/// state, so a call that runs out of input midway resumes at the right shift.
			/// </summary>
			internal uint need;	// stream check value

			// if BAD, inflateSync's marker bytes count
			internal uint marker;

			// mode independent information
			internal int nowrap;		// flag for no wrapper
			/// <summary>
			/// Compared with the window size declared in the header; a header asking for a larger
			/// window fails with "invalid window size".
			/// </summary>
			internal uint wbits;         // log2(window size)  (8..15, defaults to 15)

			internal InfBlock.inflate_blocks_state blocks; // current inflate_blocks state
		};
		//--------

		//--------
		internal static ReturnCode InflateInit(ref z_stream_s z, int method, int w)
		{
			// Only method 8 is accepted, and nothing is allocated before this check, so a failure
			// here leaves z.state untouched.
			if (method != (int)XZLib.Constant.Z_DEFLATED)
				return ReturnCode.Z_STREAM_ERROR;

			z.msg = null;
			z.state = new internal_state();
			((internal_state)z.state).blocks = null;


			// handle undocumented nowrap option (no zlib header or check)
			((internal_state)z.state).nowrap = 0;
			// A negative w selects raw deflate: -15 becomes 15 with nowrap set, so no header or
			// trailer check is read.
			if (w < 0)
			{
				w = -w;
				((internal_state)z.state).nowrap = 1;
			}

			// set window size
			if (w < 8 || w > 15)
			{
				// InflateEnd discards the half-built state, so z.state is null again after a
				// failed init.
				InflateEnd(ref z);
				return ReturnCode.Z_STREAM_ERROR;
			}
			((internal_state)z.state).wbits = (uint)w;

			// create inflate_blocks state
			if ((((internal_state)z.state).blocks =
			InfBlock.inflate_blocks_new(ref z, ((internal_state)z.state).nowrap != 0 ? false : true, 1u << w)) == null)
			{
				// The block decoder gets a window of 1 << w bytes (32768 for w = 15) and computes
				// a check only for wrapped streams; if creating it fails, the partial state is
				// torn down.
				InflateEnd(ref z);
				return ReturnCode.Z_MEM_ERROR;
			}

			// reset state
			InflateReset(ref z);

			return ReturnCode.Z_OK;
		}
		//--------

		//--------
		internal static ReturnCode InflateReset(ref z_stream_s z)
		{
			if (z == null || z.state == null)
				return ReturnCode.Z_STREAM_ERROR;

			// Counters and the message are cleared so the stream can be reused; a wrapped stream
			// restarts at METHOD to parse the header, while a raw one starts at BLOCKS.
			z.total_in = z.total_out = 0;
			z.msg = null;
			((internal_state)z.state).mode =
			 (((internal_state)z.state).nowrap != 0
					? inflate_mode.BLOCKS
					: inflate_mode.METHOD);

			// The check value returned by this reset is discarded; only the reset at end of stream
			// inside inflate keeps it, in s.was.
			uint was = 0;
			InfBlock.inflate_blocks_reset(((internal_state)z.state).blocks, ref z, ref was);

			return ReturnCode.Z_OK;
		}
		//--------

		//--------
		internal static ReturnCode InflateEnd(ref z_stream_s z)
		{
			if (z == null || z.state == null)
				return ReturnCode.Z_STREAM_ERROR;

			if (((internal_state)z.state).blocks != null) 
				InfBlock.inflate_blocks_free(ref ((internal_state)z.state).blocks, ref z);

			// With state null, any later inflate, InflateReset or InflateEnd call returns
			// Z_STREAM_ERROR.
			z.state = null;

			return ReturnCode.Z_OK;
		}
		//--------

		//--------
		private static byte NEXTBYTE(z_stream_s z)
		{
			// Reads without a bounds check, so every caller first returns when avail_in is 0; z is
			// a class, so these updates reach the caller's stream.
			z.avail_in--;
			z.total_in++;
			return z.next_in[z.next_in_index++];
		}

		/// <summary>
		/// r starts as Z_BUF_ERROR and becomes the flush-derived code once a byte is consumed, so a
		/// call that makes no progress reports Z_BUF_ERROR.
		/// </summary>
		internal static ReturnCode inflate(ref z_stream_s z,
													  FlushValue f)
		{
			ReturnCode r;
			byte b;

			internal_state s = null;

			if (z == null || z.state == null || z.next_in == null)
				return ReturnCode.Z_STREAM_ERROR;
			s = (internal_state)z.state;
			// f is reused to hold a return code: Z_FINISH maps to Z_BUF_ERROR and anything else to
			// Z_OK, and it is cast back to ReturnCode wherever progress is made.
			f = (FlushValue)((f == FlushValue.Z_FINISH)
					? ReturnCode.Z_BUF_ERROR
					: ReturnCode.Z_OK);
			r = ReturnCode.Z_BUF_ERROR;
			// A break leaves the switch but not the loop, so a case that sets BAD breaks and the
			// next pass returns Z_DATA_ERROR; goto case goes straight on to the next stage.
			for (; ; )
				switch (s.mode)
				{

					case inflate_mode.METHOD:
						if (z.avail_in == 0)
							return r;
						r = (ReturnCode)f;

						s.method = NEXTBYTE(z);
						// The low nibble is the method, and the high nibble plus 8 is the log2 of
						// the window: a method byte with high nibble 7 declares 15 and passes when
						// wbits is 15.
						b = (byte)(s.method & 0x0F);
						if (b != (int)XZLib.Constant.Z_DEFLATED)
						{
							s.mode = inflate_mode.BAD;
							z.msg = "unknown compression method";
							s.marker = 5;	// can't try inflateSync
							break;
						}
						if ((s.method >> 4) + 8 > s.wbits)
						{
							s.mode = inflate_mode.BAD;
							z.msg = "invalid window size";
							s.marker = 5;	// can't try inflateSync
							break;
						}
						s.mode = inflate_mode.FLAG;
						goto case inflate_mode.FLAG;
					case inflate_mode.FLAG:

						if (z.avail_in == 0)
							return r;
						r = (ReturnCode)f;

						b = NEXTBYTE(z);
						// The two header bytes, read as a big-endian number, must be a multiple of
						// 31: method 0x78 with flag 0x9C gives 30876 = 31 x 996.
						if (((s.method << 8) + b) % 31 != 0)
						{
							s.mode = inflate_mode.BAD;
							z.msg = "incorrect header check";
							s.marker = 5;	// can't try inflateSync
							break;
						}

						// Without the PRESET_DICT bit the header is complete and block decoding
						// begins.
						if ((b & (int)XZLib.Constant.PRESET_DICT) == 0) 
						{
							s.mode = inflate_mode.BLOCKS;
							break;
						}
						Debug.Assert(false, "The following line was never tested");
						s.mode = inflate_mode.DICT4;

						goto case inflate_mode.DICT4;
					case inflate_mode.DICT4:
						Debug.Assert(false, "The following lines were never tested");
						if (z.avail_in == 0)
							 return r;
						r = (ReturnCode)f;

						// The dictionary id arrives as four big-endian bytes, added into s.need
						// one per state.
						s.need = (uint)NEXTBYTE(z) << 24;
						s.mode = inflate_mode.DICT3;

						goto case inflate_mode.DICT3;
					case inflate_mode.DICT3:
						Debug.Assert(false, "The following lines were never tested");
						if (z.avail_in == 0)
							return r;
						r = (ReturnCode)f;

						s.need += (uint)NEXTBYTE(z) << 16;
						s.mode = inflate_mode.DICT2;
						goto case inflate_mode.DICT2;
					case inflate_mode.DICT2:
						Debug.Assert(false, "The following lines were never tested");
						if (z.avail_in == 0)
							return r;
						r = (ReturnCode)f;

						s.need += (uint)NEXTBYTE(z) << 8;
						s.mode = inflate_mode.DICT1;
						goto case inflate_mode.DICT1;
					case inflate_mode.DICT1:

						Debug.Assert(false, "The following lines were never tested");
						if (z.avail_in == 0)
							return r;
						r = (ReturnCode)f;

						s.need += NEXTBYTE(z);
						// The id is exposed through z.adler when Z_NEED_DICT is returned; calling
						// inflate again in DICT0 ends in BAD with Z_STREAM_ERROR.
						z.adler = s.need;
						s.mode = inflate_mode.DICT0;
						return ReturnCode.Z_NEED_DICT;
					case inflate_mode.DICT0:
						s.mode = inflate_mode.BAD;
						z.msg = "need dictionary";
						s.marker = 0;	// can try inflateSync
						return ReturnCode.Z_STREAM_ERROR;
					case inflate_mode.BLOCKS:
						// InfBlock consumes input and fills output. Its Z_DATA_ERROR moves the
						// stream to BAD, Z_OK is replaced by the flush-derived code, and anything
						// other than Z_STREAM_END is returned as is.
						r = InfBlock.inflate_blocks(ref s.blocks, ref z, r);
						if (r == ReturnCode.Z_DATA_ERROR)
						{
							s.mode = inflate_mode.BAD;
							s.marker = 0;       // can try inflateSync
							break;
						}
						if (r == ReturnCode.Z_OK)
							r = (ReturnCode)f;
						if (r != ReturnCode.Z_STREAM_END)
							return r;
						r = (ReturnCode)f;

						// Resetting at end of stream stores the check computed by the block
						// decoder into s.was, ready for the trailer comparison.
						InfBlock.inflate_blocks_reset(s.blocks, ref z, ref s.was);
						if (s.nowrap != 0)
						{
							// Raw streams have no trailer; the break re-enters the loop at DONE,
							// which returns Z_STREAM_END.
							s.mode = inflate_mode.DONE;
							break;
						}
						s.mode = inflate_mode.CHECK4;
						goto case inflate_mode.CHECK4;
					case inflate_mode.CHECK4:

						if (z.avail_in == 0)
							 return r;
						r = (ReturnCode)f;

						// The trailer check is read big-endian, one byte per state, in the same
						// way as the dictionary id.
						s.need = (uint)NEXTBYTE(z) << 24;
						s.mode = inflate_mode.CHECK3;

						goto case inflate_mode.CHECK3;
					case inflate_mode.CHECK3:

						if (z.avail_in == 0)
							return r;
						r = (ReturnCode)f;

						s.need += (uint)NEXTBYTE(z) << 16;
						s.mode = inflate_mode.CHECK2;

						goto case inflate_mode.CHECK2;
					case inflate_mode.CHECK2:

						if (z.avail_in == 0)
							return r;
						r = (ReturnCode)f;

						s.need += (uint)NEXTBYTE(z) << 8;
						s.mode = inflate_mode.CHECK1;

						goto case inflate_mode.CHECK1;
					case inflate_mode.CHECK1:

						if (z.avail_in == 0)
							return r;
						r = (ReturnCode)f;

						s.need += NEXTBYTE(z);
						// A mismatch between the computed check and the stored check marks the
						// data as corrupt.
						if (s.was != s.need)
						{
							s.mode = inflate_mode.BAD;
							z.msg = "incorrect data check";
							s.marker = 5;	// can't try inflateSync
							break;
						}
						s.mode = inflate_mode.DONE;
						goto case inflate_mode.DONE;
					// DONE and BAD are terminal: repeated calls keep returning the same code.
					case inflate_mode.DONE:
						return ReturnCode.Z_STREAM_END;
					case inflate_mode.BAD:
						return ReturnCode.Z_DATA_ERROR;
					default:
						return ReturnCode.Z_STREAM_ERROR;
				}
		}
		//--------
	}
}
