using System;

namespace Xceed.Compression.CompressionEngine.Managed
{
	internal class InfTrees
	{
		enum Constant
		{
			/// <summary>
			/// Upper limit on table entries in hp for one build; huft_build fails when the limit
			/// would be passed.
			/// </summary>
			MANY   = 1440,
			FIXEDH = 544,   // number of hufts used by fixed tables
			BMAX   = 15     // maximum bit length of any code
		}

		internal static ReturnCode inflate_trees_fixed(
			ref uint	bl,
			ref uint	bd,
			ref inflate_huft[]	tl,
			ref inflate_huft[]	td
			)
		{
			// The fixed tables are built once into static storage and then shared by every stream.
			if( ! fixed_built )
			{
				int k = 0;       // temporary variable
				uint f=0;                       // number of hufts used in fixed_mem
				uint[]		fixed_BL = null;
				uint[]		fixed_BD = null;
				fixed_BL = new uint[ 288 ];
				fixed_BD = new uint[ 288 ];

				// build fixed tables
				fixed_mem = new inflate_huft[ (int)Constant.FIXEDH ];

				#region Set fixed_BL
				k = 0;

				// The fixed literal/length code lengths: 0-143 use 8 bits, 144-255 use 9, 256-279
				// use 7 and 280-287 use 8.
				while( k < 144 )
					fixed_BL[ k++ ] = 8;
				while( k < 256 )
					fixed_BL[ k++ ] = 9;
				while( k < 280 )
					fixed_BL[ k++ ] = 7;
				while( k < 288 )
					fixed_BL[ k++ ] = 8;
				#endregion

				fixed_bl = 9;

				// 257 simple values, literals 0-255 and end-of-block 256; codes above that map to
				// length bases and extra bits.
				huft_build( fixed_BL, 0, 288, 257, cplens, cplext, ref fixed_tl, ref fixed_bl, fixed_mem, ref f, fixed_BD );

				#region Set fixed_BL
				// The first 30 entries are reused for the fixed distance code, with all lengths
				// set to 5 bits.
				for( k = 0; k < 30; k++ )
					fixed_BL[ k ] = 5;
				#endregion

				fixed_bd = 5;

				huft_build( fixed_BL, 0, 30, 0, cpdist, cpdext, ref fixed_td, ref fixed_bd, fixed_mem, ref f, fixed_BD );

				fixed_built = true;
			}
			
			bl = fixed_bl;
			bd = fixed_bd;
			tl = fixed_tl;
			td = fixed_td;

			return ReturnCode.Z_OK;
		}


		internal static ReturnCode inflate_trees_bits(
			uint[]		c,
			ref uint		bb,
			ref inflate_huft[]	tb,
			inflate_huft[]	hp,
			z_stream_s	z
			)
		{
			ReturnCode retval;
			uint hn = 0;    // hufts used in space
			uint[] v = null;
			v = new uint[ 19 ];
	
			// All 19 code-length symbols are simple values, so no base or extra-bit lists are
			// passed.
			retval = huft_build( c, 0, 19, 19, null, null, ref tb, ref bb, hp, ref hn, v );
			
			// Z_BUF_ERROR means an incomplete code, and bb of 0 means an empty one; both are data
			// errors for the bit-length tree.
			if( retval == ReturnCode.Z_DATA_ERROR )
				z.msg = "oversubscribed dynamic bit lengths tree";
			else if ( retval == ReturnCode.Z_BUF_ERROR || bb == 0 )
			{
				z.msg = "incomplete dynamic bit lengths tree";
				
				retval = ReturnCode.Z_DATA_ERROR;
			}

			return retval;
		}

		internal static ReturnCode inflate_trees_dynamic(
			uint nl,				// number of literal/length codes
			uint nd,				// number of distance codes
			ref uint[]		c,				// that many (total) code lengths
			ref uint		bl,
			ref uint		bd,
			ref inflate_huft[]	tl,
			ref inflate_huft[]	td,
			ref inflate_huft[]	hp,
			z_stream_s	z
		)
		{
			ReturnCode retval;
			uint hn = 0;    // hufts used in space
			uint[] v = null;

			v = new uint[ 288 ];

			// build literal/length tree
			retval = huft_build( c, 0, nl, 257, cplens, cplext, ref tl, ref bl, hp, ref hn, v );
			
			if( retval != ReturnCode.Z_OK || bl == 0 )
			{
				if( retval == ReturnCode.Z_DATA_ERROR )
					z.msg = "oversubscribed literal/length tree";
				
				else if (retval != ReturnCode.Z_MEM_ERROR)
				{
					z.msg = "incomplete literal/length tree";
					retval = ReturnCode.Z_DATA_ERROR;
				}

				System.Diagnostics.Debug.Assert( false, "The following line was never tested" );
				
				return retval;
			}

			// build distance tree
			retval = huft_build( c, nl, nd, 0, cpdist, cpdext, ref td, ref bd, hp, ref hn, v );

			// An empty distance tree is accepted only when no length codes (nl of 257 or less) are
			// present.
			if( retval != ReturnCode.Z_OK || ( bd == 0 && nl > 257 ) )
			{
				if( retval == ReturnCode.Z_DATA_ERROR )
					z.msg = "oversubscribed distance tree";
				else if( retval == ReturnCode.Z_BUF_ERROR )
				{
					z.msg = "incomplete distance tree";

					retval = ReturnCode.Z_DATA_ERROR;
				}
				else if( retval != ReturnCode.Z_MEM_ERROR )
				{
					z.msg = "empty distance tree with lengths";
					retval = ReturnCode.Z_DATA_ERROR;
				}

				System.Diagnostics.Debug.Assert( false, "The following line was never tested" );
				
				return retval;
			}

			return ReturnCode.Z_OK;
		}

		////////////////////////////////////////////////////////////////////////
		// huft_build()
		////////////////////////////////////////////////////////////////////////

		// Builds the decoding tables for the given code lengths into hp and
		// returns the table starting at the first table built.
		private static ReturnCode huft_build(
			uint[]		b,				// code lengths in bits
			uint		startindex,		// first code length to use in b
			uint		n,				// number of codes
			uint		s,				// number of simple-valued codes (0..s-1)
			uint[]		d,				// list of base values for non-simple codes
			uint[]		e,				// list of extra bits for non-simple codes
			ref inflate_huft[]	t,		// result: starting table
			ref uint	m,				// maximum lookup bits, returns actual
			inflate_huft[]	hp,			// space for trees
			ref uint	hn,				// hufts used in space
			uint[]		v				// working area: values in order of bit length
			)
		{
			uint a = 0;					// counter for codes of length k
			uint[] c = new uint[ (int)Constant.BMAX + 1 ];	// bit length count table
			uint f = 0;					// i repeats in table every f entries
			int g = 0;					// maximum code length
			int h = 0;					// table level
			uint i = 0;					// counter, current code
			uint j = 0;					// counter
			int k = 0;					// number of bits in current code
			int l;						// bits per table (returned in m)
			uint mask = 0;				// (1 << w) - 1
			uint q = 0;					// index into b and v
			uint r = 0;					// start of the current table in hp
			inflate_huft entry = new inflate_huft();		// table entry being built
			uint[] u = new uint[ (int)Constant.BMAX ];		// table stack
			int w = 0;					// bits before this table == (l * h)
			uint[] x = new uint[ (int)Constant.BMAX + 1 ];	// bit offsets, then code stack
			uint xp = 0;				// index into x
			int y = 0;					// number of dummy codes added
			uint z = 0;					// number of entries in current table
			uint first = 0;				// start of the first table in hp

			// generate counts for each bit length
			for( uint idx = 0; idx < c.Length; idx++ )
				c[ idx ] = 0;

			q = 0;
			i = n;

			do
			{
				// Count how many codes have each length; c[0] counts unused symbols.
				c[ b[ startindex + q ] ]++;
				q++;
			}
			while( --i != 0 );

			if( c[ 0 ] == n )
			{
				// null input - all zero length codes
				System.Diagnostics.Debug.Assert( false, "The lines inside this \"if\" were never tested" );

				t = null;
				m = 0;

				return ReturnCode.Z_OK;
			}

			// find minimum and maximum length, bound m by those
			l = (int)m;

			for( j = 1; j <= (uint)Constant.BMAX; j++ )
				if( c[ j ] != 0 )
					break;

			k = (int)j;					// minimum code length

			if( (uint)l < j )
				l = (int)j;

			for( i = (uint)Constant.BMAX; i != 0; i-- )
				if( c[ i ] != 0 )
					break;

			g = (int)i;					// maximum code length

			if( (uint)l > i )
				l = (int)i;

			m = (uint)l;

			// adjust last length count to fill out codes, if needed
			for( y = 1 << (int)j; j < i; j++, y <<= 1 )
				if( ( y -= (int)c[ j ] ) < 0 )
					return ReturnCode.Z_DATA_ERROR;		// more codes than bits

			if( ( y -= (int)c[ i ] ) < 0 )
				return ReturnCode.Z_DATA_ERROR;

			// Dummy codes fill an incomplete tree, so every table slot is set.
			c[ i ] += (uint)y;

			// generate starting offsets into the value table for each length
			x[ 1 ] = j = 0;
			q = 1;
			xp = 2;

			while( --i != 0 )			// i == g from above
				x[ xp++ ] = ( j += c[ q++ ] );

			// make a table of values in order of bit lengths
			q = 0;
			i = 0;

			do
			{
				// Sort symbols by code length while keeping their order within each length, as
				// canonical Huffman codes require.
				if( ( j = b[ startindex + q ] ) != 0 )
					v[ x[ j ]++ ] = i;

				q++;
			}
			while( ++i < n );

			n = x[ g ];					// set n to length of v

			// generate the Huffman codes and for each, make the table entries
			x[ 0 ] = i = 0;				// first Huffman code is zero
			q = 0;						// grab values in bit order
			h = -1;						// no tables yet - level -1
			w = -l;						// bits decoded == (l * h)
			u[ 0 ] = 0;
			r = 0;
			z = 0;

			// go through the bit lengths (k already is bits in shortest code)
			for( ; k <= g; k++ )
			{
				a = c[ k ];

				while( a != 0 )
				{
					a--;

					// here i is the Huffman code of length k bits for value v[q]
					// make tables up to required level
					while( k > w + l )
					{
						h++;
						w += l;			// previous table always l bits

						// compute minimum size table less than or equal to l bits
						z = (uint)( g - w );
						z = z > l ? (uint)l : z;

						j = (uint)( k - w );
						f = 1u << (int)j;

						// When too few codes of this length are left to fill a full l-bit table, a
						// smaller subtable is chosen.
						if( f > a + 1 )
						{
							// too few codes for k-w bit table
							f -= a + 1;			// deduct codes from patterns left
							xp = (uint)k;

							if( j < z )
							{
								while( ++j < z )	// try smaller tables up to z bits
								{
									if( ( f <<= 1 ) <= c[ ++xp ] )
										break;		// enough codes to use up j bits

									f -= c[ xp ];	// else deduct codes from patterns
								}
							}
						}

						z = 1u << (int)j;			// table entries for j-bit table

						// allocate new table
						if( hn + z > (uint)Constant.MANY )
							return ReturnCode.Z_DATA_ERROR;

						u[ h ] = r = hn;
						hn += z;

						// connect to last table, if there is one
						if( h != 0 )
						{
							x[ h ] = i;					// save pattern for backing up
							entry.bits = (byte)l;		// bits to dump before this table
							entry.exop = (byte)j;		// bits in this table
							// The link entry in the parent table is indexed by the bits of i that
							// the parent decodes.
							j = i >> ( w - l );
							entry._base = r - u[ h - 1 ] - j;	// offset to this table
							hp[ u[ h - 1 ] + j ] = new inflate_huft( entry );
						}
						else
						{
							first = r;					// first table is returned result
						}
					}

					// set up table entry
					entry.bits = (byte)( k - w );

					// Slots past the real symbols, which come from dummy codes, are marked invalid
					// (128+64).
					if( q >= n )
					{
						entry.exop = 128 + 64;			// out of values - invalid code
					}
					else if( v[ q ] < s )
					{
						entry.exop = (byte)( v[ q ] < 256 ? 0 : 32 + 64 );	// 256 is end-of-block
						entry._base = v[ q++ ];			// simple code is just the value
					}
					else
					{
						entry.exop = (byte)( e[ v[ q ] - s ] + 16 + 64 );	// non-simple - look up in lists
						entry._base = d[ v[ q++ ] - s ];
					}

					// fill code-like entries with entry
					f = 1u << ( k - w );

					// A code shorter than the table width fills every slot whose low bits match
					// it, stepping by 2^(k-w).
					for( j = i >> w; j < z; j += f )
						hp[ r + j ] = new inflate_huft( entry );

					// backwards increment the k-bit code i
					for( j = 1u << ( k - 1 ); ( i & j ) != 0; j >>= 1 )
						i ^= j;

					i ^= j;

					// backup over finished tables
					mask = ( 1u << w ) - 1;

					// Return to the parent table once every code for the current subtable has been
					// assigned.
					while( ( i & mask ) != x[ h ] )
					{
						h--;
						w -= l;
						mask = ( 1u << w ) - 1;
					}
				}
			}

			// return the tables starting at the first one built
			t = new inflate_huft[ hp.Length - (int)first ];
			Array.Copy( hp, (int)first, t, 0, hp.Length - (int)first );

			// incomplete table
			return ( y != 0 && g != 1 ) ? ReturnCode.Z_BUF_ERROR : ReturnCode.Z_OK;
		}

		static bool fixed_built = false;

		internal class inflate_huft
		{
			internal byte	exop;          // number of extra bits or operation
			internal byte	bits;          // number of bits in this code or subcode
			internal uint	_base;         // literal, length base, distance base or table offset

			internal inflate_huft()
			{
				exop	= 0;
				bits	= 0;
				_base	= 0;
			}

			internal inflate_huft( inflate_huft source )
			{
				exop	= source.exop;
				bits	= source.bits;
				_base	= source._base;
			}
		}

		static inflate_huft[]	fixed_mem = null; // space for all fixed tables
		static uint		fixed_bl = 0;
		static uint		fixed_bd = 0;
		static inflate_huft[]	fixed_tl = null;
		static inflate_huft[]	fixed_td = null;

		static readonly uint[] cplens =  // copy lengths for literal codes 257..285
		{
			3,  4,  5,  6,  7,  8,  9,  10, 11, 13, 15, 17, 19, 23, 27, 31,
			35, 43, 51, 59, 67, 83, 99, 115,131,163,195,227,258, 0,  0
		};

		/// <summary>
		/// 112 sets bits 64 and 32 together with the 16 added later, which marks literal/length
		/// codes 286 and 287 as invalid.
		/// </summary>
		static readonly uint[] cplext = // extra bits for literal codes 257..285
		{
			0,  0,  0,  0,  0,  0,  0,  0,  1,  1,  1,  1,  2,  2,  2,  2,
			3,  3,  3,  3,  4,  4,  4,  4,  5,  5,  5,  5, 0, 112,112      // 112==invalid
		};

		static readonly uint[] cpdist = // copy offsets for distance codes 0..29
		{
			1,   2,   3,   4,   5,   7,   9,   13,   17,   25,   33,   49,   65,   97,
			129, 193, 257, 385, 513, 769, 1025, 1537, 2049, 3073, 4097, 6145, 8193, 12289, 16385, 24577
		};

		static readonly uint[] cpdext = // extra bits for distance codes
		{
			0,  0,  0,  0,  1,  1,  2,  2,  3,  3,  4,  4,  5,  5,  6,  6,
			7,  7,  8,  8,  9,  9, 10, 10, 11, 11, 12, 12, 13, 13
		};
	}
}
