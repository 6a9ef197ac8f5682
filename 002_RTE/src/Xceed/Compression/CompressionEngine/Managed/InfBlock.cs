/*
 * Decodes a stream of compressed blocks into a circular output window, as a resumable state
 * machine that can stop whenever input or output runs out and carry on at the next call.
 * inflate_blocks copies the input cursor, bit buffer and window pointer into locals with LOAD,
 * then reads a 3-bit header for each block. Stored bytes are copied straight into the window,
 * fixed or dynamic code tables are built through InfTrees, and the compressed data itself is
 * handed to InfCodes. Each exit writes the locals back with UPDATE and drains the window into z's
 * output with inflate_flush. inflate_blocks_new must create the state before use, and
 * inflate_blocks_reset clears it between streams.
 */
using System;
using System.Diagnostics;

namespace Xceed.Compression.CompressionEngine.Managed
{
	internal class InfBlock
	{
		/// <summary>
		/// In a dynamic header the code-length code lengths arrive in this order, so BTREE stores
		/// the i-th 3-bit value at blens[border[i]]; for example, the first value read sets the
		/// length for symbol 16.
		/// </summary>
		private static uint [] border = // Order of the bit length code lengths 
		   {16, 17, 18, 0, 8, 7, 9, 6, 10, 5, 11, 4, 12, 3, 13, 2, 14, 1, 15};

		internal enum inflate_block_mode 
		{
			TYPE     = 0,		// get type bits (3, including end bit) 
			LENS     = 1,		// get lengths for stored 
			STORED   = 2,		// process stored block 
			TABLE    = 3,		// get table lengths 
			BTREE    = 4,		// get bit lengths tree for a dynamic block 
			DTREE    = 5,		// get length, distance trees for a dynamic block 
			CODES    = 6,		// processing fixed or dynamic block 
			DRY      = 7,		// output remaining window bytes 
			DONE     = 8,		// finished last block, done 
			BAD      = 9,		// got a data error--stuck here 
		}

		/// <summary>
		/// Persists across calls so decoding can resume in the middle of a block. bitb and bitk
		/// hold input bits not yet consumed. The window is circular: read marks the next byte to
		/// hand out and write the next byte to fill, so read == write means nothing is pending.
		/// </summary>
		internal class inflate_blocks_state
		{
			internal inflate_block_mode mode;	// current inflate_block mode 
			internal uint	left;		// if STORED, bytes left to copy 
			/// <summary>
			/// Low 5 bits are the literal/length count minus 257, the next 5 bits the distance
			/// count minus 1, and the top 4 bits the code-length count minus 4.
			/// </summary>
			internal uint	table;		// table lengths (14 bits) 
			internal uint	index;		// index into blens (or border) 
			internal uint[]	blens;		// bit lengths of codes 
			internal uint	bb;			// bit length tree depth 
			internal InfTrees.inflate_huft[] tb;		// bit length decoding tree 
			internal InfCodes.inflate_codes_state	codes;	// if CODES, current state 
			internal uint	last;		// true if this block is the last block 
			internal uint	bitk;		// bits in bit buffer 
			internal uint	bitb;		// bit buffer 
			internal InfTrees.inflate_huft[] hufts;	// single malloc for tree space 
			internal byte[] window;     // sliding window 
			internal uint	end;		// one byte after sliding window 
			/// <summary>
			/// Next window byte that inflate_flush copies to z.next_out.
			/// </summary>
			internal uint read;
			internal uint	write;		// sliding window write pointer 
			internal bool checkfn;	// check function 
			internal uint	check;		// check on output 

		}

		/// <summary>
		/// Runs the block state machine until input runs out, output is full, the stream ends or an
		/// error occurs. The incoming r is the result returned when NEEDBITS leaves early, and
		/// every return passes through inflate_flush, which may change r.
		/// </summary>
		internal static ReturnCode inflate_blocks(ref inflate_blocks_state s, ref z_stream_s z, ReturnCode r)
		{
			uint t = 0;           /* temporary storage */
			uint b = 0;           /* bit buffer */
			uint k = 0;           /* bits in bit buffer */
			uint p = 0;           /* input data pointer */
			uint n = 0;           /* bytes available there */
			uint q = 0;           /* output window write pointer */
			uint m = 0;           /* bytes to end of window or read pointer */
			ReturnCode rc = ReturnCode.Z_OK;  /* result of the tree builders */

			/* copy input/output information to locals (UPDATE macro restores) */
			LOAD (ref p, ref n, ref b, ref k, ref q, ref m, z, s);

			/* process input based on current state */
			while (true) 
			{
				switch (s.mode)
				{
					case inflate_block_mode.TYPE:
						if (!NEEDBITS ((uint)3, ref k, ref b, ref n, ref p, q, s, z, ref r)) 
							return r;
						// Bit 0 is the last-block flag and bits 1-2 are the type; for example, b &
						// 7 == 5 (binary 101) gives last = 1 and type 2, a dynamic block.
						t = (uint)(b & 7);
						s.last = (uint)(t & 1);

						switch ((int)(t >> 1))
						{
							case 0:	// stored 
								DUMPBITS ((uint)3, ref b, ref k);
								// Stored data starts on a byte boundary, so the partial-byte bits
								// left after the header are dropped; for example, k = 10 drops 2
								// bits and keeps one whole byte.
								t = (uint)(k & 7);					// go to byte boundary 
								DUMPBITS (t, ref b, ref k);
							
								s.mode = inflate_block_mode.LENS;				// get length of stored block 			
								break;
							case 1:	// fixed 
							{
								uint bl, bd;
								InfTrees.inflate_huft[] tl;
								InfTrees.inflate_huft[] td;
							
								bl = 0;
								bd = 0;
								tl = null;
								td = null;
							
								// Fixed blocks use predefined tables, so nothing past the 3 header
								// bits is read here.
								InfTrees.inflate_trees_fixed (ref bl, ref bd, ref tl, ref td);
								s.codes = InfCodes.inflate_codes_new (bl, bd, tl, td);
								
								if (s.codes == null)
								{
									r = ReturnCode.Z_MEM_ERROR;
									return LEAVE (b, k, n, p, q, s, z, r);
								}

								DUMPBITS ((uint)3, ref b, ref k);
							
								s.mode = inflate_block_mode.CODES;
							}
								break;
							case 2:	// dynamic 
								DUMPBITS ((uint)3, ref b, ref k);

								s.mode = inflate_block_mode.TABLE;
								break;
							case 3:	// illegal 
							
							default:
								DUMPBITS ((uint)3, ref b, ref k);
								s.mode = inflate_block_mode.BAD;
								z.msg = "invalid block type";
							
								r = ReturnCode.Z_DATA_ERROR;
								return LEAVE (b, k, n, p, q, s, z, r);
						}
						break;
					
					case inflate_block_mode.LENS:
						if (!NEEDBITS ((uint)32, ref k, ref b, ref n, ref p, q, s, z, ref r)) 
							return r;
						// The stored header is a 16-bit length followed by its ones' complement;
						// the inverted upper half must equal the lower half, so for example a
						// length of 0x0005 requires 0xFFFA.
						if (((~b >> 16) & 0xffff) != (b & 0xffff))
						{
							s.mode = inflate_block_mode.BAD;
							z.msg = "invalid stored block lengths";

							r = ReturnCode.Z_DATA_ERROR;
							return LEAVE (b, k, n, p, q, s, z, r);
						}
						s.left = (uint)(b & 0xffff);
						// The length bits just checked are dropped, so the stored bytes are then
						// taken from next_in directly, not through the bit buffer.
						b = k = 0;					// dump bits 
						// A zero-length stored block skips STORED and goes to DRY if it was the
						// last block, or otherwise to the next header.
						s.mode = s.left != 0 ? inflate_block_mode.STORED : (s.last != 0 ? inflate_block_mode.DRY : inflate_block_mode.TYPE);
						break;
					
					case inflate_block_mode.STORED:
						if (n == 0) 
							return LEAVE (b, k, n, p ,q, s, z, r);
						
						// When there is no room, first wrap q to the window start if read has
						// moved off 0, then flush to the caller and retry; only if the window is
						// still full does it return, so the caller can supply more output space.
						if (m == 0)
						{
							WRAP (ref q, ref m, s);
							if (m == 0) 
							{
								FLUSH (s, z, ref m, ref q, ref r);
								WRAP (ref q, ref m, s);
								if (m == 0) 
								{
									UPDATE (s, z, b, k, n, p, q);
									return inflate_flush (s, z, r);
								}
							}
						}
						r = ReturnCode.Z_OK;
						
						// Copies the smallest of the bytes left in the block, the input available
						// and the window room; for example, left 1000, n 300 and m 4096 copies 300
						// and leaves 700 for later.
						t = s.left;
						if (t > n) t = n;
						if (t > m) t = m;
						
						try 
						{
							Array.Copy(z.next_in, (int)p, s.window, (int)q, (int)t);
						}
						catch (System.ArgumentOutOfRangeException) 
						{
							z.msg = "Out of range exception";
							r = ReturnCode.Z_INTERNAL_ERROR;
							LEAVE( b, k, n, p, q, s, z, r );
						}
						catch (System.ArgumentException) 
						{
							z.msg = "Argument exception";
							r = ReturnCode.Z_INTERNAL_ERROR;
							LEAVE( b, k, n, p, q, s, z, r );
						}
						catch (System.Exception) 
						{
							z.msg = "Unknown exception";
							r = ReturnCode.Z_INTERNAL_ERROR;
							LEAVE( b, k, n, p, q, s, z, r );
						}
						p += t;  n -= t;
						q += t;  m -= t;
						if ((s.left -= t) != 0)
							break;
						s.mode = s.last != 0 ? inflate_block_mode.DRY : inflate_block_mode.TYPE;
						break;
					
					case inflate_block_mode.TABLE:
						if (!NEEDBITS ((uint)14, ref k, ref b, ref n, ref p, q, s, z, ref r)) 
							return r;

						s.table = t = (uint)(b & 0x3fff);

						// A count field above 29 would mean more than 286 literal/length or 30
						// distance symbols, so it is rejected.
						if ((((t & 0x1f) > 29) || (((t >> 5) & 0x1f) > 29)))
						{
							s.mode = inflate_block_mode.BAD;
							z.msg = "too many length or distance symbols";

							r = ReturnCode.Z_DATA_ERROR;
							return LEAVE (b, k, n, p, q, s, z, r);
						}
						// blens holds both length lists back to back, 257 + HLIT + 1 + HDIST
						// entries, so 258 to 316; the minimum already fits the 19 code-length
						// slots BTREE fills.
						t = (uint)(258 + (t & 0x1f) + ((t >> 5) & 0x1f));
						s.blens = new uint[t];
						// ZALLOC already filled the array with 0;

						DUMPBITS ((uint)14, ref b, ref k);
						s.index = 0;
						s.mode = inflate_block_mode.BTREE;
						break;
					
					case inflate_block_mode.BTREE:
						// Reads HCLEN + 4 three-bit lengths (4 to 19); the next loop zeroes the
						// rest so the tree builder sees all 19.
						while (s.index < 4 + (s.table >> 10))
						{
							if (!NEEDBITS ((uint)3, ref k, ref b, ref n, ref p, q, s, z, ref r)) 
								return r;

							s.blens[border[s.index++]] = (uint)(b & 7);
							
							DUMPBITS ((uint)3, ref b, ref k);
						}
						
						while (s.index < 19)
							s.blens[border[s.index++]] = 0;
						
						// Requested lookup depth for the bit-length tree; the builder may change
						// it through ref, and DTREE then peeks exactly bb bits.
						s.bb = 7;

						rc = InfTrees.inflate_trees_bits (s.blens, ref s.bb, ref s.tb, s.hufts, z);

						if (rc != ReturnCode.Z_OK)
						{
                            Debug.Assert(false,
                                "The lines in this \"if\" were never tested");
							r = rc;
							if (r == ReturnCode.Z_DATA_ERROR) 
							{
								s.blens = null;
								s.mode = inflate_block_mode.BAD;
							}

							return LEAVE (b, k, n, p, q, s, z, r);
						}
						
						s.index = 0;
						s.mode = inflate_block_mode.DTREE;
						break;

					case inflate_block_mode.DTREE:
						t = s.table;
						while (s.index < 258 + (t & 0x1f) + ((t >> 5) & 0x1f))
						{
							InfTrees.inflate_huft h = null;	//reset the pointer

							uint i, j, c;

							t = s.bb;

							if (!NEEDBITS (t, ref k, ref b, ref n, ref p, q, s, z, ref r)) 
								return r;

							// Peeks bb bits to find the table entry without consuming them; h.bits
							// says how many bits the code really used.
							h = s.tb[b & inflate_mask[t]];
							t = h.bits;
							c = h._base;
							// Symbols 0 to 15 are literal code lengths.
							if (c < 16)
							{
								DUMPBITS (t, ref b, ref k);
								s.blens[s.index++] = c;
							}
							else 
							{
								// Code 16 repeats the previous length 3 to 6 times using 2 extra
								// bits, 17 writes zero 3 to 10 times using 3 bits, and 18 writes
								// zero 11 to 138 times using 7 bits; for example, code 17 with
								// extra bits 101 gives j = 3 + 5 = 8 zeros.
								i = (uint)(c == 18 ? 7 : c - 14);
								j = (uint)(c == 18 ? 11 : 3);
								if (!NEEDBITS ((uint)(t + i), ref k, ref b, ref n, ref p, q, s, z, ref r)) 
									return r;

								DUMPBITS (t, ref b, ref k);
								j += (uint)(b & inflate_mask[i]);
								DUMPBITS (i, ref b, ref k);
								i = s.index;

								t = s.table;
								// A run may not pass the declared total, and code 16 needs an
								// earlier length to copy.
								if (i + j > 258 + (t & 0x1f) + ((t >> 5) & 0x1f) ||
									(c == 16 && i < 1))
								{
									s.blens = null;
									s.mode = inflate_block_mode.BAD;
									z.msg = "invalid bit length repeat";
								
									r = ReturnCode.Z_DATA_ERROR;
									return LEAVE (b, k, n, p, q, s, z, r);
								}
								
								c = (uint)(c == 16 ? s.blens[i - 1] : 0);

								uint t1;
								// j is at least 3 here, so the do-while always writes at least one
								// entry.
								do
								{
									s.blens[i++] = c;
									t1 = j - 1;
									j  = t1;
								} while (t1 != 0);
							
								s.index = i;
							}

							t = s.table;
						}
						
						s.tb = null;
					{
						uint bl, bd;
						InfTrees.inflate_huft[] tl;
						InfTrees.inflate_huft[] td;
						InfCodes.inflate_codes_state c;
						
						bl = 9;			// must be <= 9 for lookahead assumptions 
						bd = 6;			// must be <= 9 for lookahead assumptions 
						tl = null;
						td = null;

						t = s.table;

						// Builds the literal/length table from the first 257 + HLIT entries of
						// blens and the distance table from the next 1 + HDIST, storing them in
						// s.hufts; bl and bd come back as the actual root lookup bits.
						rc = InfTrees.inflate_trees_dynamic (
							(uint)(257 + (t & 0x1f)),
							(uint)(1 + ((t >> 5) & 0x1f)), 
							ref s.blens,
							ref bl,
							ref bd,
							ref tl,
							ref td,
							ref s.hufts, z);

						if (rc != ReturnCode.Z_OK)
						{
							if (rc == ReturnCode.Z_DATA_ERROR)
							{
								s.blens = null;
								s.mode = inflate_block_mode.BAD;
							}
							r = rc;

							return LEAVE (b, k, n, p, q, s, z, r);
						}
						
						if ((c = InfCodes.inflate_codes_new(bl, bd, tl, td)) == null) 
						{
							r = ReturnCode.Z_MEM_ERROR;
							return LEAVE (b, k, n, p, q, s, z, r);
						}
						
						s.codes = c;
					}
						s.blens = null;

						s.mode = inflate_block_mode.CODES;

						// Jumps straight into decoding instead of going around the loop again.
						goto case inflate_block_mode.CODES;

					case inflate_block_mode.CODES:
						// InfCodes works on the stored stream and state fields, so the locals are
						// written back before the call and reloaded after it.
						UPDATE (s, z, b, k, n, p, q);
						
						// Any result other than end-of-block means InfCodes stopped early; the
						// mode stays CODES, so the next call resumes decoding there.
						if ((r = InfCodes.inflate_codes (s, z, r)) != ReturnCode.Z_STREAM_END)
							return inflate_flush (s, z, r);

						r = ReturnCode.Z_OK;
						InfCodes.inflate_codes_free (ref s.codes);

						LOAD (ref p, ref n, ref b, ref k, ref q, ref m, z, s);

						if (s.last == 0) 
						{
							s.mode = inflate_block_mode.TYPE;
							break;
						}
						s.mode = inflate_block_mode.DRY;

						goto case inflate_block_mode.DRY;

					case inflate_block_mode.DRY:
						FLUSH (s, z, ref m, ref q, ref r);

						// The last block keeps flushing until read reaches write; otherwise it
						// returns and resumes in DRY at the next call.
						if (s.read != s.write)
							return LEAVE (b, k, n, p, q, s, z, r);
						s.mode = inflate_block_mode.DONE;
						
						goto case inflate_block_mode.DONE;

					case inflate_block_mode.DONE:
						r = ReturnCode.Z_STREAM_END;
						return LEAVE (b, k, n, p, q, s, z, r);
					
					case inflate_block_mode.BAD:
						r = ReturnCode.Z_DATA_ERROR;
						return LEAVE (b, k, n, p, q, s, z, r);
					
					default:
						r = ReturnCode.Z_STREAM_ERROR;
						return LEAVE (b, k, n, p, q, s, z, r);
				}
			}
		}

		/// <summary>
		/// Resets to drop per-block data, discards the checksum that the reset returns, releases
		/// the window and table storage, and nulls the caller's reference.
		/// </summary>
		internal static ReturnCode inflate_blocks_free(ref inflate_blocks_state s, ref z_stream_s z)
		{
			uint C = 0;

			inflate_blocks_reset (s, ref z, ref C);
			s.window = null;
			s.hufts = null;
			s = null;
			return ReturnCode.Z_OK;
		}

		/// <summary>
		/// Hands the running check to c before clearing, so callers can take the final checksum.
		/// blens and codes are released only in the modes that own them, and when checking is on,
		/// check and z.adler are reseeded from Adler32 over no data.
		/// </summary>
		internal static void inflate_blocks_reset (inflate_blocks_state s, ref z_stream_s z, ref uint c)
		{
			c = s.check;
			if (s.mode == inflate_block_mode.BTREE ||
				s.mode == inflate_block_mode.DTREE)
				s.blens = null;

			if (s.mode == inflate_block_mode.CODES)
				InfCodes.inflate_codes_free (ref s.codes);
				
			s.mode = inflate_block_mode.TYPE;
			s.bitk = 0;
			s.bitb = 0;
			s.read = s.write = 0;
			
			if (s.checkfn)
				z.adler = s.check = XZLib.Adler32 (0, null, 0, 0);
		}


		/// <summary>
		/// w is the window size in bytes and becomes end; hufts is the shared storage that the tree
		/// builders fill.
		/// </summary>
		internal static inflate_blocks_state inflate_blocks_new (ref z_stream_s z, bool check, uint w)
		{
			inflate_blocks_state s = null;

			s = new inflate_blocks_state ();
			s.hufts = new InfTrees.inflate_huft[1440];
			s.window = new byte[w];
			s.end = w;
			s.checkfn = check;
			s.mode = inflate_block_mode.TYPE;
			
			uint c = 0;

			inflate_blocks_reset (s, ref z, ref c);

			return s;
		}

		internal static void LOAD (
			ref uint p, 
			ref uint n,
			ref uint b,
			ref uint k,
			ref uint q,
			ref uint m,
			z_stream_s z,
			inflate_blocks_state s)
		{
			p = z.next_in_index; 
			n = z.avail_in; 
			b = s.bitb; 
			k = s.bitk; 
			q = s.write; 
			// Free contiguous room runs up to one byte before read when write is behind it, or
			// else to the window end; the one-byte gap keeps a full window distinct from an empty
			// one. For example, end 32768, read 100 and write 50 gives m = 49.
			m = q < s.read ? s.read - q - 1 : s.end - q;
		}

		internal static void UPDATE (
			inflate_blocks_state s,
			z_stream_s z,
			uint b,
			uint k,
			uint n,
			uint p,
			uint q)
		{
			s.bitb = b; 
			s.bitk = k; 
			z.avail_in = n; 
			// total_in advances by the bytes consumed since the stored next_in_index, so this must
			// run before that index is overwritten.
			z.total_in += p - z.next_in_index; 
			z.next_in_index = p; 
			s.write = q;
		}
 
		// inflate bit input
		internal static bool NEEDBITS (
			uint j,
			ref uint k,
			ref uint b,
			ref uint n,
			ref uint p,
			uint q,
			inflate_blocks_state s,
			z_stream_s z, ref ReturnCode r)
		{
			// Appends whole input bytes above the k bits already held until at least j are
			// present; for example, k = 2 and j = 3 pulls one byte, giving k = 10. If input runs
			// out it saves state, flushes, sets r and returns false, and the caller returns r so
			// the same mode is retried later.
			while (k < j)
			{
				if (n != 0)
					r = ReturnCode.Z_OK;
				else
				{
					r = LEAVE ( b, k, n, p, q, s, z, r );
					return false;
				}
				b |= ((uint)NEXTBYTE (ref n, ref p, z)) << (int)k;
				k += 8;
			}
			return true;
		}

		/// <summary>
		/// Drops the low j bits; callers have first made k &gt;= j, since k is unsigned.
		/// </summary>
		internal static void DUMPBITS (uint j, ref uint b, ref uint k)
		{
			b >>= (int)j;
			k -= j;
		}

		internal static byte NEXTBYTE (ref uint n, ref uint p, z_stream_s z)
		{
			n--;
			byte[] b = z.next_in;
			uint t;
			
			t = p;
			p++;
			return b[t];
		}

		/// <summary>
		/// Like NEEDBITS but without checking n, so the caller must already know that enough input
		/// bytes exist.
		/// </summary>
		internal static void GRABBITS (
			uint j,
			ref uint k,
			ref uint b,
			ref uint n,
			ref uint p,
			z_stream_s z)
		{
			for (; k < j; k += 8)
				b |= ((uint)NEXTBYTE (ref n, ref p, z)) << (int)k;
		}

		internal static void UNGRAB (
			ref uint c, 
			ref uint n,
			ref uint k,
			ref uint p,
			z_stream_s z)
		{
			// Gives whole unused bytes in the bit buffer back to the input, but no more than were
			// consumed since avail_in was last stored; for example, k = 19 with 5 bytes consumed
			// gives c = 2 and leaves k = 3.
			c = z.avail_in - n;
			c = (k >> 3) < c ? (k >> 3) : c;
			n += c;
			p -= c; 
			k -= c << 3;
		}

		internal static ReturnCode LEAVE (
			uint b,
			uint k,
			uint n,
			uint p,
			uint q,
			inflate_blocks_state s,
			z_stream_s z,
			ReturnCode r)
		{
			UPDATE (s, z, b, k, n, p, q);
			return inflate_flush (s, z, r);
		}
		
		/// <summary>
		/// inflate_mask[i] keeps the low i bits, for i from 0 to 16.
		/// </summary>
		internal static uint [] inflate_mask = {

			0x00000000, 0x00000001, 0x00000003, 0x00000007,
			0x0000000f, 0x0000001f, 0x0000003f, 0x0000007f,
			0x000000ff, 0x000001ff, 0x000003ff, 0x000007ff,
			0x00000fff, 0x00001fff, 0x00003fff, 0x00007fff,
			0x0000ffff };

		// copy as much as possible from the sliding window to the output area
		internal static void WRAP (ref uint q, ref uint m, inflate_blocks_state s)
		{
			// Wraps only when read has left position 0, because writing at 0 while read is 0 would
			// make a full window look empty.
			if (q == s.end && s.read != 0)
			{
				q = 0;
				m = q < s.read ? s.read - q - 1 : s.end - q;
			}
		}
		
		internal static void FLUSH (
			inflate_blocks_state s,
			z_stream_s z,
			ref uint m,
			ref uint q,
			ref ReturnCode r)
		{
			// Publishes q so inflate_flush sees every written byte, then reloads q and recomputes
			// the room after read has advanced.
			s.write = q;
			r = inflate_flush (s, z, r);
			q = s.write;
			m = q < s.read ? s.read - q - 1 : s.end - q;
		}

		// Flush pending output in z and window, update Adler32, update bitbuffer 
		internal static ReturnCode inflate_flush (inflate_blocks_state s, z_stream_s z, ReturnCode r)
		{
			// Copies in up to two pieces, first from read up to write, or up to end when write has
			// wrapped, and then from the window start up to write; Z_BUF_ERROR becomes Z_OK once
			// any byte moves. For example, end 100, read 90, write 20 and avail_out 50 copies 10
			// and then 20, leaving read at 20.
			uint [] n = new uint[1];
			uint p, q;

			p = z.next_out_index; 
			q = s.read; 

			n[0] = (uint)((q <= s.write ? s.write : s.end) - q);
			if (n[0] > z.avail_out) 
				n[0] = z.avail_out; 
			
			if (n[0] != 0 && r == ReturnCode.Z_BUF_ERROR)
				r = ReturnCode.Z_OK;

			z.avail_out -= n[0]; 
			z.total_out += n[0]; 
			
			if (s.checkfn)
				z.adler = s.check = XZLib.Adler32 (s.check, s.window, q, n[0]);

			Array.Copy (s.window, (int)q, z.next_out, (int)p, (int)n[0]);

			p += n[0]; 
			q += n[0]; 

			if (q == s.end)
			{
				q = 0;
				// A write pointer sitting at end is moved to 0 as well, so the second piece is
				// empty rather than the whole window.
				if (s.write == s.end) 
					s.write = 0;

				n[0] = s.write - q;
				if (n[0] > z.avail_out) 
					n[0] = z.avail_out; 

				if (n[0] != 0 && r == ReturnCode.Z_BUF_ERROR)
                {
                    Debug.Assert(false,
                        "The following line was never tested");
                    r = ReturnCode.Z_OK;
                }
					
				z.avail_out -= n[0]; 
				z.total_out += n[0];

				if (s.checkfn) 
					z.adler = s.check = XZLib.Adler32 (s.check, s.window, q, n[0]);
	
				Array.Copy (s.window, (int)q, z.next_out, (int)p, (int)n[0]);

				p += n[0];
				q += n[0];
			}
			z.next_out_index = p; 
			s.read = q;
			
			return r;
		}
	}
}
