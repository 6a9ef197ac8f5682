namespace Xceed.Compression.CompressionEngine.Managed
{
	internal class InfCodes
	{
		////////////////////////////////////////////////////////////////////////
		// inflate_codes_free()
		////////////////////////////////////////////////////////////////////////
		internal static void inflate_codes_free( ref inflate_codes_state c )
		{
			c = null;
		}

		////////////////////////////////////////////////////////////////////////
		// inflate_codes_new()
		////////////////////////////////////////////////////////////////////////
		internal static inflate_codes_state inflate_codes_new(
			uint bl, 
			uint bd, 
			InfTrees.inflate_huft[] tl,
			InfTrees.inflate_huft[] td
			)
		{
			
			inflate_codes_state c = null;
			
			c = new inflate_codes_state();
			c.mode		= inflate_codes_mode.START;
			c.lbits		= (byte)bl;
			c.dbits		= (byte)bd;
			c.ltree		= tl;
			c.ltree_ndx = 0;
			c.dtree		= td;
			c.dtree_ndx = 0;

			return c;
		}

		////////////////////////////////////////////////////////////////////////
		// inflate_codes()
		////////////////////////////////////////////////////////////////////////

		// given a stream and a btree, an itree, and window - figure out the various codes.
		internal static ReturnCode inflate_codes(
			InfBlock.inflate_blocks_state s, 
			z_stream_s z, 
			ReturnCode r
			)
		{
			uint j = 0;       // temporary storage
			int t_ndx = 0;    // array index
			uint e = 0;       // extra bits or operation
			uint b = 0;       // bit buffer
			uint k = 0;       // bits in bit buffer
			uint p = 0, q = 0;    // input data pointer, output window write pointer
			uint n = 0;       // bytes available there
			uint m = 0;       // bytes to end of window or read pointer
			int f = 0;        // pointer to copy strings from

			inflate_codes_state c = s.codes;

			// copy input/output information to locals (UPDATE macro restores)
			InfBlock.LOAD( ref p, ref n, ref b, ref k, ref q, ref m, z, s );
			
			// process input and output based on current state
			while (true) switch ( c.mode )      // waiting for "i:"=input, "o:"=output, "x:"=nothing
				{
					// x: set up for LEN
					case inflate_codes_mode.START:
						// The fast path is entered only with at least 258 bytes of window space,
						// the longest match, and 10 input bytes, so it can decode a whole
						// length/distance pair without checking for input or room.
						if (m >= 258 && n >= 10)
						{
							// update InfBlock vars
							InfBlock.UPDATE(s, z, b, k, n, p, q);

							r = InfCodes.inflate_fast(
								c.lbits, 
								c.dbits,
								c.ltree, 
								c.ltree_ndx, 
								c.dtree, 
								c.dtree_ndx, 
								s, 
								z);
						
							// restore InfBlock vars
							InfBlock.LOAD(ref p, ref n, ref b, ref k, ref q, ref m, z, s);

							if (r != ReturnCode.Z_OK)
							{
								// Z_STREAM_END from the fast path means end-of-block was decoded;
								// any other non-OK result is a data error.
								c.mode = ((r == ReturnCode.Z_STREAM_END) ? 
									inflate_codes_mode.WASH : inflate_codes_mode.BADCODE);
								break;
							}
						}

						// get length/literal/eob next
						c.need		= c.lbits;
						c.tree		= c.ltree;
						c.tree_ndx	= c.ltree_ndx;
						c.mode		= inflate_codes_mode.LEN;
						break;

					// i: getting length/literal/eob
					case inflate_codes_mode.LEN:
						j = c.need;

						if (!(InfBlock.NEEDBITS(j, ref k, ref b, ref n, ref p, q, s, z, ref r)))
							return r;

						// Index the current table with the low j bits; the entry's bits field says
						// how many of them the code actually used.
						t_ndx = (int)(c.tree_ndx + ((uint)b & InfBlock.inflate_mask[j]));

						InfBlock.DUMPBITS( c.tree[ t_ndx ].bits, ref b, ref k );

						e = c.tree[ t_ndx ].exop;
				
						if (e == 0)
						{
							// literal
							c.lit = c.tree[t_ndx]._base;
							c.mode = inflate_codes_mode.LIT;
						}
						else
						{
							// Bit 16 of exop marks a length base whose low four bits give the
							// count of extra bits; bit 64 clear means a link to a subtable indexed
							// by e more bits.
							if( ( e & 16 ) != 0 )
							{
								// length
								c._get = e & 15;
								c.len = c.tree[ t_ndx ]._base;
								c.mode = inflate_codes_mode.LENEXT;
							}
							else if( (e & 64) == 0 )
							{
								// next table
								c.need = e;
								// The subtable offset is relative to this entry, so it is added to
								// t_ndx and not to the table start.
								c.tree_ndx = (uint)t_ndx + c.tree[ t_ndx ]._base;
							}
							else if( ( e & 32) != 0 )
							{
								// end of block
								c.mode = inflate_codes_mode.WASH;
							}
							else
							{
								// invalid code
								c.mode = inflate_codes_mode.BADCODE;

								z.msg = "invalid literal/length code";

								r = ReturnCode.Z_DATA_ERROR;

								return InfBlock.LEAVE(
									b, 
									k, 
									n, 
									p, 
									q, 
									s, 
									z, 
									r);

							}
						}
						break;

					// i: getting length extra (have base)
					case inflate_codes_mode.LENEXT:
						j = c._get;

						if (!(InfBlock.NEEDBITS(j, ref k, ref b, ref n, ref p, q, s, z, ref r)))
							return r;

						// Extra bits are added to the base; for example length code base 11 with
						// one extra bit of 1 gives 12.
						c.len += ((uint)b & (uint)InfBlock.inflate_mask[j]);

						InfBlock.DUMPBITS(j, ref b, ref k);

						// A length is always followed by a distance, so decoding switches to the
						// distance tree.
						c.need = c.dbits;
						c.tree = c.dtree;
						c.tree_ndx = c.dtree_ndx;

						c.mode = inflate_codes_mode.DIST;

						break;

					// i: get distance next
					case inflate_codes_mode.DIST:
						j = c.need;

						if( ! ( InfBlock.NEEDBITS( j, ref k, ref b, ref n, ref p, q, s, z, ref r ) ) )
							return r;

						t_ndx = (int)( c.tree_ndx + ( ( uint )b & InfBlock.inflate_mask[ j ] ) );

						InfBlock.DUMPBITS( c.tree[ t_ndx ].bits, ref b, ref k );

						e = c.tree[ t_ndx ].exop;

						if( ( e & 16 ) != 0 )
						{
							// distance
							c._get = e & 15;
							c.dist = c.tree[ t_ndx ]._base;
							c.mode = inflate_codes_mode.DISTEXT;
						}
						else if( ( e & 64 ) == 0 )
						{
							// next table
							c.need = e;
							c.tree_ndx = (uint)t_ndx + c.tree[ t_ndx ]._base;
						}
						else
						{
							c.mode = inflate_codes_mode.BADCODE;

							z.msg = "invalid distance code";

							r = ReturnCode.Z_DATA_ERROR;
							
							return InfBlock.LEAVE( b, k, n, p, q, s, z, r );
						}

						break;

					// i: getting distance extra
					case inflate_codes_mode.DISTEXT:

						j = c._get;

						if( ! ( InfBlock.NEEDBITS( j, ref k, ref b, ref n, ref p, q, s, z, ref r ) ) )
							return r;

						c.dist += ( ( uint )b & InfBlock.inflate_mask[ j ] );

						InfBlock.DUMPBITS( j, ref b, ref k );

						c.mode = inflate_codes_mode.COPY;

						break;

					// i: copying bytes in window, waiting for space
					case inflate_codes_mode.COPY:
					{
						// do the copy
						f = (int)(q - c.dist);

						// A distance larger than the write position wraps around the circular
						// window; repeating the add keeps an oversized distance inside the array
						// too.
						while( f < 0 )
							// modulo window size-"while" instead
							f += (int)s.end;	// of "if" handles invalid distances

						while( c.len != 0 )
						{
							// When the window end is reached, first wrap to the start, then flush
							// to free space; if there is still no room, save state and return so
							// the copy can resume later with c.len unchanged.
							if( m == 0 )
							{
								InfBlock.WRAP( ref q, ref m, s );

								if( m == 0 )
								{
									InfBlock.FLUSH( s, z, ref m, ref q, ref r );

									InfBlock.WRAP( ref q, ref m, s );

									if( m == 0 )
									{
										InfBlock.UPDATE(s, z, b, k, n, p, q);

										return InfBlock.inflate_flush( s, z, r );
									}
								}
							}

							// Clear any result left by a flush so that progress is reported as
							// Z_OK.
							r = ReturnCode.Z_OK;
							s.window[ q++ ] = s.window[ f++ ];

							m--;

							// The source pointer wraps on its own, separate from q, because it may
							// cross the window end partway through the copy.
							if( f == s.end )
								f = 0;

							c.len--;
						}

						c.mode = inflate_codes_mode.START;
						break;
					}

					// i: copying literal, waiting for space
					case inflate_codes_mode.LIT:

						// The same wrap, flush and retry order as in COPY; c.mode stays LIT, so
						// the literal is written on the next call.
						if (m == 0)
						{
							InfBlock.WRAP( ref q, ref m, s );
							
							if( m == 0 )
							{
								InfBlock.FLUSH( s, z, ref m, ref q, ref r );
								
								InfBlock.WRAP( ref q, ref m, s );

								if( m == 0 )
								{
									InfBlock.UPDATE(s, z, b, k, n, p, q);

									return InfBlock.inflate_flush( s, z, r );
								}
							}
						}
						r = ReturnCode.Z_OK;
						s.window[ q++ ] = (byte)c.lit;
						m--;
                        
						c.mode = inflate_codes_mode.START;

						break;
           
					// x: got eob, possibly still output waiting
					case inflate_codes_mode.WASH:
						// NEEDBITS may have pulled one whole byte past the end-of-block code; it
						// is handed back so that the next block starts at the right byte.
						if (k > 7)		  // return unused bytes (if any) back to input
						{                 // Can always return one
							System.Diagnostics.Debug.Assert((k < 16), "inflate_codes grabbed too many bytes");

							k -= 8;
							n++;
							p--;
						}

						InfBlock.FLUSH( s, z, ref m, ref q, ref r );

						// Stay in WASH until every decoded byte has been flushed out of the
						// window.
						if( !( s.read == s.write ) )
						{
							return InfBlock.LEAVE( b, k, n, p, q, s, z, r );
						}

						c.mode = inflate_codes_mode.END;
						break;

					// x: got end of block
					case inflate_codes_mode.END:
						r = ReturnCode.Z_STREAM_END;

						return InfBlock.LEAVE( b, k, n, p, q, s, z, r );

					// x: got error
					case inflate_codes_mode.BADCODE:
						r = ReturnCode.Z_DATA_ERROR;

						return InfBlock.LEAVE( b, k, n, p, q, s, z, r );

					default:
						r = ReturnCode.Z_STREAM_ERROR;

						return InfBlock.LEAVE( b, k, n, p, q, s, z, r );
				}
		}


		////////////////////////////////////////////////////////////////////////
		// inflate_fast()
		////////////////////////////////////////////////////////////////////////

		// inflate (decompress) the codes in a deflated (compressed) block.
		private static ReturnCode inflate_fast(
			uint bl, 
			uint bd,
			InfTrees.inflate_huft[] tl, uint tl_ndx,
			InfTrees.inflate_huft[] td, uint td_ndx,
			InfBlock.inflate_blocks_state s,
			z_stream_s z
			)
		{
			// variables
			uint t = 0;        // temporary pointer
			InfTrees.inflate_huft[] tree = null;   // table currently decoded
			uint t_ndx = 0;    // start of the current table
			uint e = 0;        // extra bits or operation
			uint b = 0;        // bit buffer
			uint k = 0;        // bits in bit buffer
			uint p = 0;        // input data pointer
			uint n = 0;        // bytes available there
			uint f = 0;        // pointer into window
			uint m = 0;        // bytes to end of window
			uint ml;           // mask for literal/length tree
			uint md;           // mask for distance tree
			uint c2 = 0;       // bytes to copy
			uint d;            // distance back to copy from
			int r;             // copy source pointer

			// load input, output, bit values
			InfBlock.LOAD( ref p, ref n, ref b, ref k, ref f, ref m, z, s );

			// initialize masks
			ml = InfBlock.inflate_mask[ bl ];
			md = InfBlock.inflate_mask[ bd ];

			// do until not enough input or output space for fast loop
			do
			{                       // assume called with m >= 258 and n >= 10
				// get literal/length code
				InfBlock.GRABBITS( 20, ref k, ref b, ref n, ref p, z ); // max bits for literal/length code

				// The first lookup uses the root table with ml, a mask of bl bits, for example 9
				// bits gives 0x1FF.
				t = b & ml;
				tree = tl;
				t_ndx = tl_ndx;

				if( ( e = tree[ t_ndx + t ].exop ) == 0 )
				{
					InfBlock.DUMPBITS( tree[ t_ndx + t ].bits, ref b, ref k );
            
					s.window[ f++ ] = (byte)tree[ t_ndx + t ]._base;
					
					// A literal was decoded so decrement the available output space indicator
					m--;
				}
				else
				{
					do
					{
						InfBlock.DUMPBITS( tree[ t_ndx + t ].bits, ref b, ref k );

						if( ( e & 16 ) != 0 )
						{
							// length
							e &= 15;

							// c2 is the match length: the base from the entry plus e extra bits.
							c2 = tree[ t_ndx + t ]._base + ( b & InfBlock.inflate_mask[ e ] );

							InfBlock.DUMPBITS( e, ref b, ref k );

							// decode distance base of block to copy
							InfBlock.GRABBITS( 15, ref k, ref b, ref n, ref p, z );

							t = b & md;
							tree = td;
							t_ndx = td_ndx;
							e = tree[ t_ndx + t ].exop;
							
							do
							{
								InfBlock.DUMPBITS( tree[ t_ndx + t ].bits, ref b, ref k );

								if( ( e & 16 ) != 0 )
								{
									// distance
									e &= 15;

									// get extra bits (up to 13)
									InfBlock.GRABBITS( e, ref k, ref b, ref n, ref p, z );

									d = tree[ t_ndx + t ]._base + ( b & InfBlock.inflate_mask[ e ] );

									InfBlock.DUMPBITS( e, ref b, ref k );

									// do the copy
									m -= c2;

									r = (int)( f - d );

									if( r < 0 )
									{
										do
										{
											r += (int)s.end;	// force pointer in window
										}
										while( r < 0 );			// covers invalid distances

										// e is the number of bytes from r to the window end; a
										// copy longer than that is split in two at the wrap.
										e = s.end - (uint)r;

										if( c2 > e )
										{
											// if source crosses
									        
											c2 -= e;          // wrapped copy

											do
											{
												s.window[ f++ ] = s.window[ r++ ];
											}
											while( --e != 0 );

											r = 0;

											do
											{
												s.window[ f++ ] = s.window[ r++ ];
											}
											while( --c2 != 0 );
										}
										else
										{
											// Two bytes are copied before the loop because a match
											// is at least 3 bytes long, so c2 is still nonzero
											// when the do-while starts.
											s.window[ f++ ] = s.window[ r++ ];	c2--;

											s.window[ f++ ] = s.window[ r++ ];	c2--;

											do
											{
												s.window[ f++ ] = s.window[ r++ ];
											}
											while( --c2 != 0 );
										}
									}
									else
									{
										s.window[ f++ ] = s.window[ r++ ];	c2--;

										s.window[ f++ ] = s.window[ r++ ];	c2--;

										do
										{
											s.window[ f++ ] = s.window[ r++ ];
										}
										while( --c2 != 0 );
									}

									break;
								}
						        
								else if( ( e & 64 ) == 0 )
								{
									// Follow a subtable link: move to the offset, then index it by
									// the next e bits of input.
									t += tree[ t_ndx + t ]._base;
									t += b & InfBlock.inflate_mask[ e ];

									e = tree[ t_ndx + t ].exop;
								}
								else
								{
									z.msg = "invalid distance code";

									InfBlock.UNGRAB( ref c2, ref n, ref k, ref p, z );

									InfBlock.UPDATE( s, z, b, k, n, p, f );
							
									return ReturnCode.Z_DATA_ERROR;
								}
							}
							while( true );

							break;
						}

						if( ( e & 64 ) == 0 )
						{
							t += tree[ t_ndx + t ]._base;
							t += b & InfBlock.inflate_mask[ e ];

							if( ( e = tree[ t_ndx + t ].exop ) == 0 )
							{
								InfBlock.DUMPBITS( tree[ t_ndx + t ].bits, ref b, ref k );
						        
								s.window[ f++ ] = (byte)tree[ t_ndx + t ]._base;

								// A literal was decoded so decrement the available output space indicator
								m--;

								break;
							}
						}
						else if( ( e & 32 ) != 0 )
						{
							// The fast path stops at end-of-block; whole unused bytes in the bit
							// buffer go back to the input first.
							InfBlock.UNGRAB( ref c2, ref n, ref k, ref p, z );

							InfBlock.UPDATE( s, z, b, k, n, p, f );

							return ReturnCode.Z_STREAM_END;
						}
						else
						{
							z.msg = "invalid literal/length code";

							InfBlock.UNGRAB( ref c2, ref n, ref k, ref p, z );

							InfBlock.UPDATE( s, z, b, k, n, p, f );

							return ReturnCode.Z_DATA_ERROR;
						}
					}
					while( true );
				}
			}
			while( m >= 258 && n >= 10 );

			// not enough input or output-restore pointers and return
			InfBlock.UNGRAB( ref c2, ref n, ref k, ref p, z );

			InfBlock.UPDATE( s, z, b, k, n, p, f );

			return ReturnCode.Z_OK;
		}

		/// <summary>
		/// Decoder state kept between calls so decoding can stop on lack of input or output and
		/// resume at the same step.
		/// </summary>
		internal class inflate_codes_state
		{
			internal inflate_codes_mode		mode;		// current inflate_codes mode
			internal uint					len;
			internal InfTrees.inflate_huft[]	tree;		// pointer into tree
			internal uint					tree_ndx;
			internal uint					need;		// bits needed
			internal uint					lit;		// literal
			internal uint					_get;		// bits to get for extra
			internal uint					dist;		// distance back to copy from
			internal byte					lbits;		// ltree bits decoded per branch
			internal byte					dbits;		// dtree bits decoder per branch
			internal InfTrees.inflate_huft[]	ltree;		// literal/length/eob tree
			internal uint					ltree_ndx;
			internal InfTrees.inflate_huft[]	dtree;		// distance tree
			internal uint					dtree_ndx;
		}

		internal enum inflate_codes_mode
		{
			START,		// x: set up for LEN
			LEN,		// i: get length/literal/eob next
			LENEXT,		// i: getting length extra (have base)
			DIST,		// i: get distance next
			DISTEXT,	// i: getting distance extra
			COPY,		// o: copying bytes in window, waiting for space
			LIT,		// o: got literal, waiting for output space
			WASH,		// o: got eob, possibly still output waiting
			END,		// x: got eob and all data flushed
			BADCODE		// x: got error
		}
	}
}
