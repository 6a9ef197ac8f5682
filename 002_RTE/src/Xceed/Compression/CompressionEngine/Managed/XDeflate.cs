namespace Xceed.Compression.CompressionEngine.Managed
{
  using System;
  using System.Runtime.InteropServices;
  using System.Runtime.CompilerServices;
  using System.Diagnostics;

  internal class XDeflate
  {
    // Private types

    internal enum Constant : int
    {
      LENGTH_CODES = 29,
      LITERALS = 256,
      /// <summary>
      /// 256 literals, one end-of-block code and 29 length codes give 286 literal/length symbols.
      /// </summary>
      L_CODES = (LITERALS + 1 + LENGTH_CODES),
      D_CODES = 30,
      BL_CODES = 19,
      /// <summary>
      /// A Huffman tree over 286 leaves has at most 2 * 286 - 1 nodes. The heap and node arrays are
      /// sized 2 * 286 + 1 = 573.
      /// </summary>
      HEAP_SIZE = ((2 * L_CODES) + 1),
      MAX_BITS = 15,
      /// <summary>
      /// MIN_LOOKAHEAD is 258 + 3 + 1 = 262 bytes. That covers one longest match plus the bytes
      /// needed to hash the string that follows it.
      /// </summary>
      MIN_LOOKAHEAD = (MAX_MATCH + MIN_MATCH + 1),
      MIN_MATCH = 3,
      MAX_MATCH = 258,
      TOO_FAR = 4096
    }

    internal enum StreamStatus : int
    {
      /// <summary>
      /// Status starts at INIT_STATE only when the zlib header is still owed. Raw streams start at
      /// BUSY_STATE. deflateEnd treats any value other than these three as an uninitialized stream.
      /// </summary>
      INIT_STATE = 42,
      BUSY_STATE = 113,
      FINISH_STATE = 666
    }

    private enum Compress_func : int
    {
      deflate_stored,
      deflate_fast,
      deflate_slow
    }

    /// <summary>
    /// These values tell deflate whether to return OK and wait for more input or output, or to mark
    /// the stream as finished.
    /// </summary>
    private enum block_state : int
    {
      need_more,                 // block not completed, need more input or more output 
      block_done,                // block flush performed 
      finish_started,            // finish started, need only more output at next deflate 
      finish_done                // finish done, accept no more input or output 
    }

    internal class internal_state : Xceed.Compression.CompressionEngine.Managed.internal_state
    {
      // Add internal state to the XDeflate Compress Function


      // Functions
      internal internal_state()
      {
        // Each tree holds 2 * codes + 1 entries so the internal nodes built over the leaves fit in
        // the same array. This constructor fills every slot, so entries are never null.
        dyn_ltree = new Tree.ct_data[(2 * (int)Constant.L_CODES) + 1];
        int i = 0;

        for( ; i < dyn_ltree.Length ; i++ )
          dyn_ltree[ i ] = new Tree.ct_data();

        dyn_dtree = new Tree.ct_data[(2 * (int)Constant.D_CODES) + 1];
        i = 0;

        for( ; i < dyn_dtree.Length ; i++ )
          dyn_dtree[ i ] = new Tree.ct_data();

        bl_tree = new Tree.ct_data[(2 * (int)Constant.BL_CODES) + 1];
        i = 0;

        for( ; i < bl_tree.Length ; i++ )
          bl_tree[ i ] = new Tree.ct_data();
      }


      // Members
      internal z_stream_s strm;                 // pointer back to this zlib stream
      internal StreamStatus status = 0;         // as the name implies
      internal byte[] pending_buf;              // output still pending
      /// <summary>
      /// Both match buffers share pending_buf (see DeflateInit), so this is four times lit_bufsize.
      /// </summary>
      internal uint pending_buf_size;           // size of pending_buf 
      internal uint pending_out = 0;            // next pending byte to output to the stream
      internal int pending;                     // nb of bytes in the pending buffer
      /// <summary>
      /// The value is 1 for a raw stream with no zlib wrapper. It becomes -1 once the Adler-32
      /// trailer has been written, and deflateReset turns it back to 0. Only 0 makes read_buf
      /// update the checksum.
      /// </summary>
      internal int noheader;                    // suppress zlib header and adler32
      internal DataTypeValue data_type;         // UNKNOWN, BINARY or ASCII 
      internal byte method;                     // STORED (for zip only) or DEFLATED 
      internal FlushValue last_flush = 0;       // value of flush param for previous deflate call 

      // used by deflate.c
      internal uint w_size = 0;                 // LZ77 window size (32K by default) 
      internal uint w_bits = 0;                 // log2(w_size)
      internal uint w_mask = 0;                 // w_size - 1
      internal byte[] window;                   // Sliding window
      // Actual size of window: 2*wSize, except when the user input buffer is directly used as sliding window.         
      internal uint window_size = 0;
      // Maximum distance for reachable match (w_size - MIN_LOOKAHEAD)
      // Avoid slow random access to data too far back.
      internal uint max_dist = 0;

      internal uint max_match = 0;
      internal uint min_lookahead = 0;

      // Link to older string with same hash index. To limit the size of this array to 64K,
      //   * this link is maintained only for the last 32K strings. An index in this array is thus a
      //   * window index modulo 32K.
      internal ushort[] prev;          // Prev [WSIZE]
      // Heads of the hash chains or NIL.
      internal ushort[] head;          // Head[HASH_SIZE]

      internal uint ins_h = 0;         // hash index of string to be inserted
      internal uint hash_size = 0;     // number of elements in hash table
      internal uint hash_bits = 0;     // log2(hash_size)
      internal uint hash_mask = 0;     // hash_size-1

      // Number of bits by which ins_h should be shifted at each input
      //   * step. It must be such that after MIN_MATCH steps, the oldest
      //   * byte no longer takes part in the hash key, that is:
      //   *   hash_shift * MIN_MATCH >= hash_bits
      internal uint hash_shift = 0;

      // Window position at the beginning of the current output block. Gets
      //   * negative when the window is moved backwards.
      internal int block_start = 0;

      internal uint match_length = 0;    // length of best match
      internal uint prev_match = 0;      // previous match
      internal int match_available = 0;  // set if previous match exists
      internal uint strstart = 0;        // start of string to insert
      internal uint match_start = 0;     // start of matching string
      internal uint lookahead = 0;       // number of valid bytes ahead in window

      // Length of the best match at previous step. Matches not greater than this
      //   * are discarded. This is used in the lazy match evaluation.
      internal uint prev_length = 0;

      // To speed up deflation, hash chains are never searched beyond this
      //   * length.  A higher limit improves compression ratio but degrades the speed.
      internal uint max_chain_length = 0;

      // Attempt to find a better match only when the current match is strictly
      //   * smaller than this value. This mechanism is used only for compression
      //   * levels >= 4.
      internal uint max_lazy_match = 0;

      // compression level (1..9)
      internal int level = 0;

      // favor or force Huffman coding
      internal CompressionStrategy strategy = CompressionStrategy.Z_DEFAULT_STRATEGY;

      // Use a faster search when the previous match is longer than this
      internal uint good_match = 0;

      // Stop searching when current match exceeds this
      internal int nice_match = 0;

      // literal and length tree
      internal Tree.ct_data[] dyn_ltree;

      // distance tree
      internal Tree.ct_data[] dyn_dtree;

      // Huffman tree for bit lengths
      internal Tree.ct_data[] bl_tree;

      internal Tree.tree_desc l_desc = new Tree.tree_desc();
      internal Tree.tree_desc d_desc = new Tree.tree_desc();
      internal Tree.tree_desc bl_desc = new Tree.tree_desc();

      internal ushort[] bl_count = new ushort[(int)Constant.MAX_BITS + 1];
      internal int[] heap = new int[2 * (int)Constant.L_CODES + 1]; // heap used to build the Huffman trees
      internal int heap_len = 0;                                    // number of elements in the heap
      internal int heap_max = 0;                                    // element of largest frequency
      internal byte[] depth = new byte[2 * (int)Constant.L_CODES + 1];

      /// <summary>
      /// This is an offset into pending_buf, not a separate array. It holds one byte per symbol:
      /// the literal, or the match length minus 3.
      /// </summary>
      internal int l_buf;                         // buffer for literals or lengths
      internal uint lit_bufsize = 0;

      // size of match buffer for literals/lengths.  There are 4 reasons for
      //   * limiting lit_bufsize to 64K:
      //   *   - frequencies can be kept in 16 bit counters
      //   *   - if compression is not successful for the first block, all input
      //   *     data is still in the window so we can still emit a stored block even
      //   *     when input comes from standard input.  (This can also be done for
      //   *     all blocks if lit_bufsize is not greater than 32K.)
      //   *   - if compression is not successful for a file smaller than 64K, we can
      //   *     even emit a stored file instead of a stored block (saving 5 bytes).
      //   *     This is applicable only for zip (not gzip or zlib).
      //   *   - creating new Huffman trees less frequently may not provide fast
      //   *     adaptation to changes in the input data statistics. (Take for
      //   *     example a binary file with poorly compressible code followed by
      //   *     a highly compressible string table.) Smaller buffer sizes give
      //   *     fast adaptation but have of course the overhead of transmitting
      //   *     trees more frequently.
      //   *   - I can't count above 4
      //   

      internal int d_buf;                                 // buffer for distances
      internal uint last_lit = 0;        // running index in l_buf
      internal uint opt_len = 0;         // bit length of current block with optimal trees
      internal uint static_len = 0;      // bit length of current block with static trees
      internal uint matches = 0;         // number of string matches in current block
      internal int last_eob_len = 0;     // bit length of EOB code for last block

      internal ushort bi_buf;            // Output buffer. bits are inserted starting at the bottom (least significant bits).
      internal int bi_valid;             // Number of valid bits in bi_buf.  bi_buf[bi_valid-1] contains the newest
      // bit, while bi_buf[0] contains the oldest bit. All bits above bi_valid are always zero
    }
    /// <summary>
    /// Search parameters for one compression level. The constructor copies them into the state in
    /// lm_init and deflateParams.
    /// </summary>
    private class config
    {
      internal config(ushort good_length,
                      ushort max_lazy,
                      ushort nice_length,
                      ushort max_chain,
                      Compress_func func)
      {
        this.good_length = good_length;
        this.max_lazy = max_lazy;
        this.nice_length = nice_length;
        this.max_chain = max_chain;
        this.func = func;
      }

      // reduce lazy search above this match length 
      internal ushort good_length;
      // do not perform lazy search above this match length 
      internal ushort max_lazy;
      // quit search above this match length 
      internal ushort nice_length;
      // maximum hash chain length 
      internal ushort max_chain;
      internal Compress_func func;
    }


    // Public functions

    internal static string[] z_errmsg =
      {
        "need dictionary",     // Z_NEED_DICT       2  
        "stream end",          // Z_STREAM_END      1
        "",                    // Z_OK              0
        "file error",          // Z_ERRNO         (-1)
        "stream error",        // Z_STREAM_ERROR  (-2)
        "data error",          // Z_DATA_ERROR    (-3)
        "insufficient memory", // Z_MEM_ERROR     (-4)
        "buffer error",        // Z_BUF_ERROR     (-5)
        "incompatible version",// Z_VERSION_ERROR (-6)
        "internal error"       // Z_INTERNAL_ERROR(-7)
      };

    // Parameters of each compression level (0..9)
    private static config[] configuration_table =
      {
        //          good lazy nice chain
        new config( 0,   0,   0,   0,    Compress_func.deflate_stored ), // store only
        new config( 4,   4,   8,   4,    Compress_func.deflate_fast ),   // maximum speed, no lazy matches
        new config( 4,   5,   16,  8,    Compress_func.deflate_fast ),
        new config( 4,   6,   32,  32,   Compress_func.deflate_fast ),
        new config( 4,   4,   16,  16,   Compress_func.deflate_slow ),   // lazy matches
        new config( 8,   16,  32,  32,   Compress_func.deflate_slow ),
        new config( 8,   16,  128, 128,  Compress_func.deflate_slow ),
        new config( 8,   32,  128, 256,  Compress_func.deflate_slow ),
        new config( 32,  128, 258, 1024, Compress_func.deflate_slow ),
        new config( 32,  258, 258, 4096, Compress_func.deflate_slow )    // maximum compression
      };

    private static byte[] m_adler16 =
      {
        203, 247, 24, 95, 58, 142, 93, 251, 54, 12, 141, 25, 143, 58, 254, 107,
        72, 94, 250, 152, 141, 237, 254, 40, 33, 11, 132, 101, 246, 95, 59, 135,
        37, 250, 127, 230, 108, 123, 25, 253, 144, 188, 237, 242, 95, 36, 58, 255,
        107, 204, 45, 59, 255, 47, 201, 127, 251, 87, 72, 94, 199, 170, 184, 216,
        203, 95, 122, 62, 128, 107, 253, 24, 58, 138, 37, 254, 1, 143, 81, 76,
        33, 200, 154, 143, 220, 202, 24, 97, 79, 164, 111, 143, 36, 58, 255, 123,
        254, 15, 228, 93, 116, 39, 247, 155, 255, 167, 202, 100, 95, 125, 207, 43,
        188, 95, 112, 255, 22, 202, 56, 200, 107, 15, 11, 254, 169, 139, 246, 204,
        45, 24, 79, 164, 101, 202, 97
      };

    /// <summary>
    /// Validates the parameters, allocates the window, hash tables and pending buffer, then resets
    /// the stream. Any value out of range returns Z_STREAM_ERROR before anything is allocated or
    /// attached to strm.
    /// </summary>
    internal static ReturnCode DeflateInit(z_stream_s strm, int level, int method, int windowBits,
      int memLevel, CompressionStrategy strategy)
    {
      int wrap = 0;

      if( strm == null )
        return ReturnCode.Z_STREAM_ERROR;

      strm.msg = null;

      // A level of -1 selects the default level of 6.
      if( level == -1 ) // default compression
        level = 6;

      // A negative windowBits asks for a raw deflate stream. The sign is stripped and the header,
      // trailer and checksum are suppressed.
      if( windowBits < 0 )
      { // suppress zlib wrapper 
        wrap = 1;
        windowBits = -windowBits;
      }

      // Only method 8 (deflate) is accepted. The window must be 512 to 32768 bytes, memLevel 1 to
      // 9, level 0 to 9, and strategy 0 to 2.
      if( (memLevel < 1) || (memLevel > 9) || (method != 8)
        || (windowBits < 9) || (windowBits > 15)
        || (level < 0) || (level > 9)
        || ((int)strategy < 0) || ((int)strategy > 2) )
      {
        return ReturnCode.Z_STREAM_ERROR;
      }

      internal_state s = new internal_state();

      strm.state = s;
      s.strm = strm;

      s.noheader = wrap;
      s.w_bits = (uint)windowBits;
      // windowBits 15 gives w_size 32768 and w_mask 32767.
      s.w_size = (uint)1 << (int)s.w_bits;
      s.w_mask = s.w_size - 1;

      // The value is w_size - 262, for example 32768 - 262 = 32506. Matches are never sought
      // further back than this.
      s.max_dist = MAX_DIST(s);

      s.max_match = (uint)Constant.MAX_MATCH;
      s.min_lookahead = (uint)Constant.MIN_LOOKAHEAD;

      s.hash_bits = (uint)memLevel + 7;
      s.hash_size = (uint)1 << (int)s.hash_bits;
      s.hash_mask = s.hash_size - 1;
      // This is the shift rounded up so that hash_shift * 3 >= hash_bits. For example, hash_bits
      // 15 gives (15 + 2) / 3 = 5, so a byte is shifted out of the 15-bit key after three updates.
      s.hash_shift = ((s.hash_bits + (uint)Constant.MIN_MATCH - 1) / (uint)Constant.MIN_MATCH);

      // The window holds two halves. fill_window moves the upper half down once strstart passes
      // w_size + max_dist.
      s.window = new byte[2 * s.w_size];

      s.prev = new ushort[s.w_size];

      s.head = new ushort[s.hash_size];

      // Addition binds tighter than the shift, so this is 1 << (memLevel + 6). memLevel 8 gives
      // 16384 symbols.
      s.lit_bufsize = (uint)1 << memLevel + 6; // 8K elements by default 

      // The layout is output bytes in [0, lit_bufsize), distances (2 bytes each) in [lit_bufsize,
      // 3 * lit_bufsize), and literals or lengths in [3 * lit_bufsize, 4 * lit_bufsize).
      s.pending_buf = new byte[s.lit_bufsize * 4];
      s.pending_buf_size = s.lit_bufsize * 4;

      s.d_buf = (int)(s.lit_bufsize);
      s.l_buf = (3 * (int)s.lit_bufsize);

      s.level = level;

      s.strategy = strategy;
      s.method = (byte)method;

      return deflateReset( strm );
    }

    /// <summary>
    /// Restarts the stream on the existing buffers. It clears counters, the checksum, pending
    /// output, the trees and the match state, but keeps level, strategy and window size.
    /// </summary>
    internal static ReturnCode deflateReset( z_stream_s strm )
    {
      if( (strm == null) || (strm.state == null) )
        return ReturnCode.Z_STREAM_ERROR;

      strm.total_in = strm.total_out = 0;
      strm.msg = null;
      strm.data_type = DataTypeValue.Z_UNKNOWN;

      internal_state s = (internal_state)strm.state;
      s.pending = 0;
      s.pending_out = 0;

      // After a finished zlib stream, noheader is -1. Setting it back to 0 makes the next stream
      // write a header and checksum again.
      if( s.noheader < 0 ) // was set to -1 by deflate( flush = Z_FINISH ); 
      {
        s.noheader = 0;
      }

      s.status = ( s.noheader != 0 ) ? StreamStatus.BUSY_STATE : StreamStatus.INIT_STATE;

      // 1 is the Adler-32 starting value for an empty input.
      strm.adler = 0x00000001;
      s.last_flush = FlushValue.Z_NO_FLUSH;

      Tree._tr_init( s );
      lm_init( s );

      return ReturnCode.Z_OK;
    }

    /// <summary>
    /// Compresses as much input as fits into the output buffer. Repeated calls with the same flush
    /// value are needed when avail_out runs out. After Z_FINISH, only further Z_FINISH calls are
    /// accepted.
    /// </summary>
    internal static ReturnCode deflate( z_stream_s strm, FlushValue flush )
    {
      if( (strm == null) || (strm.state == null)
        || (int)flush > (int)FlushValue.Z_FINISH || (int)flush < (int)FlushValue.Z_NO_FLUSH )
      {
        return ReturnCode.Z_STREAM_ERROR;
      }

      internal_state s = (internal_state)strm.state;

      // Once FINISH_STATE is reached, any flush other than Z_FINISH is rejected. Input is also
      // rejected by the check that follows.
      if( (strm.next_out == null) || ((strm.next_in == null) && (strm.avail_in != 0))
        || ((s.status == StreamStatus.FINISH_STATE) && (flush != FlushValue.Z_FINISH)) )
      {
        return ERR_RETURN( strm, ReturnCode.Z_STREAM_ERROR );
      }

      // At least one output byte is needed for progress. Every return path below relies on this.
      if( strm.avail_out == 0 )
        return ERR_RETURN( strm, ReturnCode.Z_BUF_ERROR );

      s.strm = strm; // just in case

      FlushValue old_flush = s.last_flush;
      s.last_flush = flush;

      // Write the zlib header
      if( s.status == StreamStatus.INIT_STATE )
      {
        // The first byte is method 8 plus (w_bits - 8) << 4. For example, w_bits 15 gives 0x78, so
        // header starts as 0x7800.
        uint header = ( 8 + ((s.w_bits - 8) << 4) ) << 8;
        // Levels map to the FLEVEL field: 1 and 2 give 0, 3 and 4 give 1, 5 and 6 give 2, 7 to 9
        // give 3. For level 0 the shifted value is negative, becomes a large uint, and is clamped
        // to 3.
        uint level_flags = (uint)( ( s.level - 1 ) >> 1 );

        if( level_flags > 3 )
          level_flags = 3;

        header |= (level_flags << 6);

        if( s.strstart != 0 )
          header |= 0x20; // preset dictionary

        // This makes the 16-bit header a multiple of 31, as zlib requires. For example, level 6
        // gives 0x7880 = 30848, whose remainder mod 31 is 3. Adding 28 gives 0x789C.
        header += (uint)(31 - (header % 31));

        s.status = StreamStatus.BUSY_STATE;
        putShortMSB( s, header );

        // Save the intial adler32 value
        if( s.strstart != 0 )
        {
          Debug.Assert(false, "The lines inside this \"if\" were never tested");

          putShortMSB( s, (uint)(strm.adler >> 16) );
          putShortMSB( s, (uint)(strm.adler & 0xffff) );
        }

        // The checksum of the data itself starts here, after any dictionary identifier has been
        // written.
        strm.adler = 1;
      }

      // Flush as much pending output as possible 
      if( s.pending != 0 )
      {
        flush_pending( strm );

        if( strm.avail_out == 0 )
        {
          // Since avail_out is 0, deflate will be called again with
          // more output space, but possibly with both pending and
          // avail_in equal to zero. There won't be anything to do, 
          // but this is not an error situation so make sure we return OK 
          // instead of BUF_ERROR at next call of deflate:
          s.last_flush = (FlushValue)(-1);
          // Setting last_flush to -1 makes any flush on the next call count as stronger than the
          // old one. This avoids Z_BUF_ERROR for a call that simply has nothing left to do.
          return ReturnCode.Z_OK;
        }

      }
      else if( (strm.avail_in == 0) && ((int)flush <= (int)old_flush) && (flush != FlushValue.Z_FINISH) )
      {
        return ERR_RETURN( strm, ReturnCode.Z_BUF_ERROR );
      }

      // User must not provide more input after the first FINISH:
      if( (s.status == StreamStatus.FINISH_STATE) && (strm.avail_in != 0) )
        return ERR_RETURN( strm, ReturnCode.Z_BUF_ERROR );

      // Compression runs when there is input, buffered lookahead, or a flush that has not yet been
      // completed by finishing.
      if( strm.avail_in != 0 || s.lookahead != 0 || ((flush != FlushValue.Z_NO_FLUSH) && (s.status != StreamStatus.FINISH_STATE)) )
      {
        block_state bstate = block_state.finish_done;

        switch( configuration_table[s.level].func )
        {
          case Compress_func.deflate_stored:
            bstate = deflate_stored( s, flush );
            break;

          case Compress_func.deflate_fast:
            bstate = deflate_fast( s, flush );
            break;

          case Compress_func.deflate_slow:
            bstate = deflate_slow( s, flush );
            break;
        }

        // FINISH_STATE is set as soon as the final block has started. Later calls then only drain
        // output.
        if( (bstate == block_state.finish_started) || (bstate == block_state.finish_done) )
        {
          s.status = StreamStatus.FINISH_STATE;
        }

        // With need_more or finish_started, the caller must call again with more output space.
        // Marking last_flush keeps that call from failing with Z_BUF_ERROR.
        if( (bstate == block_state.need_more) || (bstate == block_state.finish_started) )
        {
          if( strm.avail_out == 0 )
          {
            s.last_flush = (FlushValue)(-1); // avoid BUF_ERROR next call, see above
          }

          return ReturnCode.Z_OK;
          // If flush != Z_NO_FLUSH && avail_out == 0, the next call  
          // of deflate should use the same flush parameter to make sure  
          // that the flush is complete. So we don't have to output an  
          // empty block here, this will be done at next call. This also  
          // ensures that for a very small output buffer, we emit at most  
          // one empty block.  
        }

        // The flush ended a block, so the flush kind adds a marker. A partial flush adds an empty
        // static block; other flushes add an empty stored block, which byte-aligns the output.
        if( bstate == block_state.block_done )
        {
          if( flush == FlushValue.Z_PARTIAL_FLUSH )
          {
            Debug.Assert(false, "The following line was never tested");

            Tree._tr_align( s );
          }
          else
          {
            Tree._tr_stored_block( s, null, 0, 0, false );
            /* For a full flush, this empty block will be recognized
             * as a special marker by inflate_sync().
             */

            if( flush == FlushValue.Z_FULL_FLUSH )
            {
              // A full flush empties the hash chains so later data does not refer to anything
              // before this point.
              CLEAR_HASH( s );
            }
          }

          flush_pending( strm );

          if( strm.avail_out == 0 )
          {
            Debug.Assert(false, "The lines inside this \"if\" were never tested");

            s.last_flush = (FlushValue)(-1); // avoid BUF_ERROR at next call, see above
            return ReturnCode.Z_OK;
          }
        }
      }

      Debug.Assert((strm.avail_out > 0), "bug2");

      // For flushes other than Z_FINISH, the work for this call ends here without a trailer.
      if( flush != FlushValue.Z_FINISH )
      {
        return ReturnCode.Z_OK;
      }

      // Raw streams end without a checksum. noheader stays 1.
      if( s.noheader != 0 )
      {
        return ReturnCode.Z_STREAM_END;
      }

      // Write the checksum info
      putShortMSB( s, (uint)(strm.adler >> 16) );
      putShortMSB( s, (uint)(strm.adler & 0xffff) );
      flush_pending( strm );

      // If avail_out is zero, we won't see this at next call
      s.noheader = -1; // write the checksum only once 

      // If part of the trailer is still pending, the caller must call with Z_FINISH again. The
      // check at 544 then sees -1 and returns Z_STREAM_END once the pending bytes have drained.
      return (s.pending != 0) ? ReturnCode.Z_OK : ReturnCode.Z_STREAM_END;
    }

    /// <summary>
    /// Releases the buffers and detaches the state. It returns Z_DATA_ERROR when the stream was
    /// still BUSY, meaning it ended before finishing.
    /// </summary>
    internal static ReturnCode deflateEnd( z_stream_s strm )
    {
      if( (strm == null) || (strm.state == null) )
        return ReturnCode.Z_STREAM_ERROR;

      StreamStatus status = ( (internal_state)strm.state ).status;

      if( ( status != StreamStatus.INIT_STATE )
        && ( status != StreamStatus.BUSY_STATE )
        && ( status != (StreamStatus.FINISH_STATE) ) )
      {
        // Return an error if the stream was not properly initialized.

        if( XDeflate.m_adler16[ strm.avail_in % 32 ] == 0 )
          return ReturnCode.Z_INTERNAL_ERROR;

        return ReturnCode.Z_STREAM_ERROR;
      }

      ( (internal_state)strm.state ).pending_buf = null;
      ( (internal_state)strm.state ).head = null; // List s.head
      ( (internal_state)strm.state ).prev = null; // List s.prev
      ( (internal_state)strm.state ).window = null; // Array s.window
      strm.state = null;

      // Only streams left in BUSY_STATE report Z_DATA_ERROR. Initialized but unused streams and
      // finished streams return Z_OK.
      return ( status == StreamStatus.BUSY_STATE ) ? ReturnCode.Z_DATA_ERROR : ReturnCode.Z_OK;
    }

    /// <summary>
    /// Changes level and strategy mid-stream. If the block function changes after input has been
    /// seen, the data so far is first flushed with Z_PARTIAL_FLUSH so it is coded under the old
    /// function.
    /// </summary>
    internal static ReturnCode deflateParams( z_stream_s strm, int level, CompressionStrategy strategy )
    {
      Debug.Assert(false, "This function was never tested");

      if( strm == null || strm.state == null )
        return ReturnCode.Z_STREAM_ERROR;

      internal_state s = (internal_state)strm.state;

      if( level == -1 ) // default compression
      {
        level = 6;
      }

      if( level < 0 || level > 9 || (int)strategy < 0 || (int)strategy > 2 )
      {
        return ReturnCode.Z_STREAM_ERROR;
      }

      Compress_func func = configuration_table[s.level].func;

      ReturnCode err = ReturnCode.Z_OK;

      if( (func != configuration_table[level].func) && (strm.total_in != 0) )
      {
        // Flush the last buffer:
        err = deflate( strm, FlushValue.Z_PARTIAL_FLUSH );
      }

      if( s.level != level )
      {
        s.level = level;
        s.max_lazy_match = configuration_table[level].max_lazy;
        s.good_match = configuration_table[level].good_length;
        s.nice_match = configuration_table[level].nice_length;
        s.max_chain_length = configuration_table[level].max_chain;
      }

      s.strategy = strategy;

      return err;
    }

    /* ===========================================================================
 * Initialize the "longest match" routines for a new zlib stream
 */
    private static void lm_init( internal_state s )
    {
      s.window_size = (uint)2 * s.w_size;

      // Zero in head is the empty-chain marker. This is why window position 0 never serves as a
      // match source.
      CLEAR_HASH( s );

      // Set the default configuration parameters:
      s.max_lazy_match = configuration_table[s.level].max_lazy;
      s.good_match = configuration_table[s.level].good_length;
      s.nice_match = configuration_table[s.level].nice_length;
      s.max_chain_length = configuration_table[s.level].max_chain;

      s.strstart = 0;
      s.block_start = 0;
      s.lookahead = 0;
      s.match_length = s.prev_length = (uint)Constant.MIN_MATCH - 1;
      s.match_available = 0;
      s.ins_h = 0;
    }

    private static ReturnCode ERR_RETURN( z_stream_s strm, ReturnCode err )
    {
      strm.msg = ERR_MSG( err );
      return err;
    }

    // Output a short MSB first on the stream.
    // IN assertion: there is enough room in pendingBuf.
    private static void putShortMSB( internal_state s, uint b )
    {
      Tree.put_byte( s, (byte)( b >> 8 ) );
      Tree.put_byte( s, (byte)( b & 0xff ) );
    }

    /* ===========================================================================
 * Flush as much pending output as possible. All deflate() output goes
 * through this function so some applications may wish to modify it
 * to avoid allocating a large strm->next_out buffer and copying into it.
 * (See also read_buf()).
 */
    private static void flush_pending( z_stream_s strm )
    {
      internal_state s = (internal_state)strm.state;

      uint len = (uint)s.pending;

      if( len > strm.avail_out )
        len = strm.avail_out;

      if( len == 0 )
        return;

      Array.Copy( s.pending_buf, (int)s.pending_out, strm.next_out, (int)strm.next_out_index, (int)len );
      strm.next_out_index += len;
      s.pending_out += len;
      strm.total_out += len;
      strm.avail_out -= len;
      s.pending -= (int)len;

      if( s.pending == 0 )
      {
        s.pending_out = 0;
      }
    }

    /* ===========================================================================
* Copy without compression as much as possible from the input stream, return
* the current block state.
* This function does not insert new strings in the dictionary since
* uncompressible data is probably not useful. This function is used
* only for the level=0 compression option.
* NOTE: this function should be optimized to avoid extra copying from
* window to pending_buf.
*/
    private static block_state deflate_stored( internal_state s, FlushValue flush )
    {
      // Stored blocks are limited to 0xffff bytes, pending_buf is limited
      // to pending_buf_size, and each stored block has a 5 byte header: 

      uint max_block_size = 0xffff;

      if( max_block_size > s.pending_buf_size - 5 )
      {
        max_block_size = s.pending_buf_size - 5;
      }

      // Copy as much as possible from input to output:
      while( true )
      {
        // Fill the window as much as possible:
        if( s.lookahead <= 1 )
        {
          Debug.Assert((s.strstart < s.w_size + s.max_dist || s.block_start >= (int)s.w_size), "slide too late");

          fill_window( s );

          if( s.lookahead == 0 && flush == FlushValue.Z_NO_FLUSH )
            return block_state.need_more;

          if( s.lookahead == 0 ) // flush the current block
            break;
        }

        Debug.Assert((s.block_start >= 0), "block gone");

        // Level 0 takes the whole lookahead at once. No strings are hashed, so strstart simply
        // jumps to the end of the data read.
        s.strstart += s.lookahead;
        s.lookahead = 0;

        // Emit a stored block if pending_buf will be full:          

        uint max_start = (uint)s.block_start + max_block_size;

        // When the current block has reached max_block_size bytes, it is cut at max_start. The
        // bytes beyond that point go back into lookahead.
        if( ( s.strstart == 0 ) || ( s.strstart >= max_start ) )
        {
          Debug.Assert(false, "The lines inside this \"if\" were never tested");

          // strstart == 0 is possible when wraparound on 16-bit machine 
          s.lookahead = s.strstart - max_start;
          s.strstart = max_start;

          FLUSH_BLOCK_ONLY( s, false );

          if( s.strm.avail_out == 0 )
            return block_state.need_more;
        }

        // Flush if we may have to slide, otherwise block_start may become
        // negative and the data will be gone: 

        if( (uint)s.strstart - s.block_start >= s.max_dist )
        {
          FLUSH_BLOCK_ONLY( s, false );

          if( s.strm.avail_out == 0 )
            return block_state.need_more;
        }
      }
      // Reached only when the input is exhausted and a flush was requested. The remainder goes out
      // as the last block when finishing.
      FLUSH_BLOCK_ONLY( s, ( flush == FlushValue.Z_FINISH ) );

      if( s.strm.avail_out == 0 )
      {
        Debug.Assert(false, "The following line was never tested");

        return ( flush == FlushValue.Z_FINISH ) ? block_state.finish_started : block_state.need_more;
      }

      return ( flush == FlushValue.Z_FINISH ) ? block_state.finish_done : block_state.block_done;
    }

    /* ===========================================================================
     * Compress as much as possible from the input stream, return the current
     * block state.
     * This function does not perform lazy evaluation of matches and inserts
     * new strings in the dictionary only for unmatched strings or for short
     * matches. It is used only for the fast compression options.
     */
    private static block_state deflate_fast( internal_state s, FlushValue flush )
    {
      uint hash_head = 0; // head of the hash chain
      bool bflush = false; // set if current block must be flushed

      Debug.Assert(!(s.method == 9));

      while( true )
      {
        // Make sure that we always have enough lookahead, except
        // at the end of the input file. We need MAX_MATCH bytes
        // for the next match, plus MIN_MATCH bytes to insert the
        // string following the next match.

        if( s.lookahead < s.min_lookahead )
        {
          fill_window( s );

          if( s.lookahead < s.min_lookahead && flush == FlushValue.Z_NO_FLUSH )
          {
            return block_state.need_more;
          }

          if( s.lookahead == 0 )
            break;
        }

        // Insert the string window[strstart .. strstart+2] in the
        // dictionary, and set hash_head to the head of the hash chain:

        if( s.lookahead >= 3 )
        {
          INSERT_STRING( s, s.strstart, ref hash_head );
        }

        // Find the longest match, discarding those <= prev_length.
        // At this point we have always match_length < MIN_MATCH

        if( hash_head != 0 && ( s.strstart - hash_head <= s.max_dist ) )
        {
          // To simplify the code, we prevent matches with the string
          // of window index 0 (in particular we have to avoid a match
          // of the string with itself at the start of the input file).
          if( s.strategy != CompressionStrategy.Z_HUFFMAN_ONLY )
          {
            s.match_length = longest_match( s, hash_head );
          }
          // longest_match() sets match_start 
        }

        if( s.match_length >= 3 )
        {
          _tr_tally_dist( s, s.strstart - s.match_start, s.match_length - (uint)Constant.MIN_MATCH, ref bflush );
          s.lookahead -= s.match_length;

          // Insert new strings in the hash table only if the match length
          // is not too large. This saves time but degrades compression.
          if( ( s.match_length <= s.max_lazy_match ) && ( s.lookahead >= (uint)Constant.MIN_MATCH ) )
          {
            s.match_length--; // string at strstart already in table

            uint tempLength = 0;

            do
            {
              s.strstart++;

              INSERT_STRING( s, s.strstart, ref hash_head );
              tempLength = s.match_length = s.match_length - 1;
              // strstart never exceeds WSIZE-MAX_MATCH, so there are
              // always MIN_MATCH bytes ahead. 
            }
            while( tempLength != 0 );

            s.strstart++;
          }
          else
          {
            // For a long match, the inner strings are skipped and the rolling hash is rebuilt from
            // the two bytes at the new position.
            s.strstart += s.match_length;
            s.match_length = 0;
            s.ins_h = s.window[s.strstart];

            UPDATE_HASH( s, ref s.ins_h, s.window[s.strstart + 1] );

            // If lookahead < MIN_MATCH, ins_h is garbage, but it does not
            // matter since it will be recomputed at next deflate call.
          }
        }
        else
        {
          // No match, output a literal byte
          _tr_tally_lit( s, s.window[s.strstart], ref bflush );
          s.lookahead--;
          s.strstart++;
        }

        // When the symbol buffer is full, the block is emitted. If output space runs out, the
        // function returns and continues on the next call.
        if( bflush )
        {
          FLUSH_BLOCK_ONLY( s, false );

          if( s.strm.avail_out == 0 )
          {
            return block_state.need_more;
          }
        }
      }

      FLUSH_BLOCK_ONLY( s, flush == FlushValue.Z_FINISH );

      if( s.strm.avail_out == 0 )
      {
        Debug.Assert(false, "The following line was never tested");

        return ( flush == FlushValue.Z_FINISH ) ? block_state.finish_started : block_state.need_more;
      }

      return ( flush == FlushValue.Z_FINISH ) ? block_state.finish_done : block_state.block_done;
    }

    /* ===========================================================================
    * Same as above, but achieves better compression. We use a lazy
    * evaluation for matches: a match is finally adopted only if there is
    * no better match at the next window position.
    */
    private static block_state deflate_slow( internal_state s, FlushValue flush )
    {
      uint hash_head = 0;          // head of hash chain
      bool bflush = false;         // set if current block must be flushed

      Debug.Assert(!(s.method == 9));

      // Process the input block.
      while( true )
      {
        // Make sure that.we always have enough lookahead, except
        // at the end of the input file. We need MAX_MATCH bytes
        // for the next match, plus MIN_MATCH bytes to insert the
        // string following the next match.
        if( s.lookahead < s.min_lookahead )
        {
          fill_window( s );

          if( s.lookahead < s.min_lookahead && flush == FlushValue.Z_NO_FLUSH )
          {
            return block_state.need_more;
          }

          if( s.lookahead == 0 )
            break; // flush the current block
        }

        // Insert the string window[strstart .. strstart+2] in the
        // dictionary, and set hash_head to the head of the hash chain:
        if( s.lookahead >= 3 )
        {
          INSERT_STRING( s, s.strstart, ref hash_head );
        }

        // Find the longest match, discarding those <= prev_length.
        s.prev_length = s.match_length;
        s.prev_match = s.match_start;
        s.match_length = (uint)Constant.MIN_MATCH - 1;

        // Searching is skipped when the held match already reaches max_lazy_match, so that match
        // is kept.
        if( hash_head != 0
          && ( s.prev_length < s.max_lazy_match )
          && ( s.strstart - hash_head <= s.max_dist ) )
        {
          // To simplify the code, we prevent matches with the string
          // of window index 0 (in particular we have to avoid a match
          // of the string with itself at the start of the input file).
          if( s.strategy != CompressionStrategy.Z_HUFFMAN_ONLY )
          {
            s.match_length = longest_match( s, hash_head );
          }
          // longest_match() sets match_start 
          if( ( s.match_length <= 5 ) && ( ( s.strategy == CompressionStrategy.Z_FILTERED )
            || ( s.match_length == (uint)Constant.MIN_MATCH && s.strstart - s.match_start > (uint)Constant.TOO_FAR ) ) )
          {
            // If prev_match is also MIN_MATCH, match_start is garbage
            // but we will ignore the current match anyway.
            s.match_length = (uint)Constant.MIN_MATCH - 1;
          }
        }

        // If there was a match at the previous step and the current
        // match is not better, output the previous match:
        if( s.prev_length >= 3
          && ( s.match_length <= s.prev_length ) )
        {
          uint max_insert = s.strstart + s.lookahead - (uint)Constant.MIN_MATCH;
          // Do not insert strings in hash table beyond this.

          _tr_tally_dist( s, s.strstart - 1 - s.prev_match, s.prev_length - (uint)Constant.MIN_MATCH, ref bflush );

          // Insert in hash table all strings up to the end of the match.
          // strstart-1 and strstart are already inserted. If there is not
          // enough lookahead, the last two strings are not inserted in
          // the hash table.
          s.lookahead -= s.prev_length - 1;
          // The held match of length L started at strstart - 1, and strstart already points at its
          // second byte. Its last L - 1 bytes are consumed from lookahead. The loop inserts L - 2
          // strings, and the final increment leaves strstart just past the match. For example, L =
          // 5 inserts 3 strings and advances strstart by 4.
          s.prev_length -= 2;

          uint temp = 0;

          do
          {
            s.strstart = temp = s.strstart + 1;
            // Strings that start too close to the end of the data to have three valid bytes are
            // not hashed.
            if( temp <= max_insert )
              INSERT_STRING( s, s.strstart, ref hash_head );

            s.prev_length = temp = s.prev_length - 1;
            // strstart never exceeds WSIZE-MAX_MATCH, so there are
            // always MIN_MATCH bytes ahead.
          }
          while( temp != 0 );

          s.match_available = 0;
          s.match_length = (uint)Constant.MIN_MATCH - 1;
          s.strstart++;

          if( bflush )
          {
            FLUSH_BLOCK_ONLY( s, false );

            if( s.strm.avail_out == 0 )
              return block_state.need_more;
          }
        }
        else if( s.match_available != 0 )
        {
          // If there was no match at the previous position, output a
          // single literal. If there was a match but the current match
          // is longer, truncate the previous match to a single literal.
          _tr_tally_lit( s, s.window[s.strstart - 1], ref bflush );
          if( bflush )
          {
            FLUSH_BLOCK_ONLY( s, false );
          }

          s.strstart++;
          s.lookahead--;
          // The return comes after the counters have been advanced, so the next call resumes at
          // the correct position.
          if( s.strm.avail_out == 0 )
            return block_state.need_more;
        }
        else
        {
          // There is no previous match to compare with, wait for
          // the next step to decide. 
          s.match_available = 1;
          s.strstart++;
          s.lookahead--;
        }
      }

      Debug.Assert(!(flush == FlushValue.Z_NO_FLUSH), "no flush?");

      // A position still held at end of input is emitted as a literal.
      if( s.match_available != 0 )
      {
        _tr_tally_lit( s, s.window[s.strstart - 1], ref bflush );
        s.match_available = 0;
      }

      FLUSH_BLOCK_ONLY( s, flush == FlushValue.Z_FINISH );

      if( s.strm.avail_out == 0 )
      {
        return ( flush == FlushValue.Z_FINISH ) ? block_state.finish_started : block_state.need_more;
      }

      return ( flush == FlushValue.Z_FINISH ) ? block_state.finish_done : block_state.block_done;
    }


    /* ===========================================================================
* Fill the window when the lookahead becomes insufficient.
* Updates strstart and lookahead.
*
* IN assertion: lookahead < MIN_LOOKAHEAD
* OUT assertions: strstart <= window_size-MIN_LOOKAHEAD
*    At least one byte has been read, or avail_in == 0; reads are
*    performed for at least two bytes (required for the zip translate_eol
*    option -- not supported here).
*/
    private static void fill_window( internal_state s )
    {
      uint n;
      uint m;
      uint p;
      uint more; // Amount of free space at the end of the window. 
      uint wsize = s.w_size;

      Debug.Assert(!(s.method == 9));

      do
      {
        // This is the free space after the buffered data.
        more = s.window_size - s.lookahead - s.strstart;

        // Deal with !#@$% 64K limit:
        if( ( more == 0 ) && ( s.strstart == 0 ) && ( s.lookahead == 0 ) )
        {
          more = wsize;
        }
        else if( more == uint.MaxValue )
        {
          (more)--;
        }
        // If the window is almost full and there is insufficient
        // lookahead, move the upper half to the lower one to make
        // room in the upper half.
        else if( s.strstart >= wsize + s.max_dist )
        {
          // By the IN assertion, the window is not empty so we can't
          // confuse memcpy() with memset().

          Array.Copy( s.window, (int)wsize, s.window, 0, (int)wsize );

          s.match_start -= wsize;
          s.strstart -= wsize; // We now have strstart >= MAX_DIST
          s.block_start -= (int)wsize;

          // Slide the hash table (could be avoided with 32 bit values
          // at the expense of memory usage). We slide even when level == 0
          // to keep the hash table consistent if we switch back to level > 0
          // later. (Using level 0 permanently is not an optimal usage of
          // zlib, so we don't care about this pathological case.)

          n = s.hash_size;
          p = n;

          uint temp;

          do
          {
            m = s.head[p -= 1];
            // Positions below wsize now lie outside the window and become 0, the empty marker. For
            // example, with wsize 32768, 40000 becomes 7232 and 1000 becomes 0.
            s.head[p] = (ushort)( ( m >= wsize ) ? ( m - wsize ) : 0 );
            temp = n - 1;
            n = temp;
            // temp is for dealing with unsigned int.
          }
          while( temp != 0 );

          n = wsize;

          p = n;

          do
          {
            m = s.prev[p -= 1];
            s.prev[p] = (ushort)( ( m >= wsize ) ? ( m - wsize ) : 0 );
            // If n is not on any hash chain. prev[n] is garbage but
            // its value will never be used.
            temp = n - 1;
            n = temp;
            // temp is for dealing with unsigned int.
          }
          while( temp != 0 );

          more += wsize;
        }

        if( s.strm.avail_in == 0 )
          return;

        Debug.Assert((more >= 2), "more < 2");

        // New bytes are appended directly after the existing lookahead.
        n = (uint)read_buf( s.strm, s.window, s.strstart + s.lookahead, more );
        s.lookahead += n;

        // Initialize the hash value now that we have some input:
        if( s.lookahead >= (uint)Constant.MIN_MATCH )
        {
          // The rolling hash is primed with the first two bytes. INSERT_STRING adds the third.
          s.ins_h = s.window[s.strstart];
          UPDATE_HASH( s, ref s.ins_h, s.window[s.strstart + 1] );

          // If lookahead < MIN_MATCH, ins_h is garbage, but this is
          // not important since only literal bytes will be emitted.
        }

      }
      while( s.lookahead < (uint)Constant.MIN_LOOKAHEAD && s.strm.avail_in != 0 );
    }

    /// <summary>
    /// Records one symbol in the block buffers and counts it in the frequency tables. dist 0 marks
    /// a literal. It returns true once the buffer holds lit_bufsize - 1 symbols, meaning the block
    /// must be flushed.
    /// </summary>
    private static bool _tr_tally( internal_state s, uint dist, uint lc )
    // unsigned dist;  // distance of matched string
    // unsigned lc;    // match length-MIN_MATCH or unmatched char (if dist==0)
    {
      s.pending_buf[s.d_buf + ( s.last_lit * 2 )] = (byte)( dist >> 8 );
      s.pending_buf[s.d_buf + ( s.last_lit * 2 ) + 1] = (byte)( dist & 0xff );

      s.pending_buf[s.l_buf + (long)(s.last_lit++)] = (byte)lc;
      int code;

      if( dist == 0 )
      {
        // lc is the unmatched char
        s.dyn_ltree[lc].freq_code++;
      }
      else
      {
        s.matches++;
        // Here, lc is the match length - MIN_MATCH
        dist--;     // dist = match distance - 1
        Debug.Assert(( dist < s.max_dist )
          && ( lc <= s.max_match - (uint)Constant.MIN_MATCH )
          && ( (int)Tree.d_code( dist ) < (int)Constant.D_CODES ),
          "_tr_tally: bad match");

        code = Tree._length_code[lc];
        // Length codes follow the 256 literals and the end-of-block code, so they start at symbol
        // 257.
        s.dyn_ltree[code + (int)Constant.LITERALS + 1].freq_code++;
        s.dyn_dtree[(int)Tree.d_code( dist )].freq_code++;
      }
      return s.last_lit == s.lit_bufsize - 1;
    }

    /* ===========================================================================
* Set match_start to the longest match starting at the given string and
* return its length. Matches shorter or equal to prev_length are discarded,
* in which case the result is equal to prev_length and match_start is
* garbage.
* IN assertions: cur_match is the head of the hash chain for the current
* string (strstart) and its distance is <= MAX_DIST, and prev_length >= 1
* OUT assertion: the match length is not greater than s.lookahead
*/
    private static uint longest_match( internal_state s, uint cur_match )
    // DeflateState *s;
    // IPos cur_match;                             /* current match */
    {
      uint chain_length = s.max_chain_length;      /* max hash chain length */

      uint scan = (uint)s.strstart;                /* current string */
      uint match;                                  /* matched string */
      int len;                      /* length of current match */
      int best_len = (int)s.prev_length;           /* best match length so far */

      // Stop when current match exceeds this 
      int nice_match = s.nice_match;

      // Stop when cur_match becomes <= limit. To simplify
      // the code, we prevent matches with the string of window index 0.
      // In order to simplify the code, particularly on 16 bit machines, match
      //   * distances are limited to MAX_DIST instead of WSIZE.
      uint limit = ( s.strstart > s.max_dist ) ? s.strstart - s.max_dist : 0;

      // Do not look for matches beyond this
      uint wmask = s.w_mask;
      uint strend = s.strstart + s.max_match;

      // Comparing the bytes at the current best length first rejects most candidates that cannot
      // beat it, before a full comparison is done.
      byte scan_end1 = s.window[scan + best_len - 1];
      byte scan_end = s.window[scan + best_len];

      // Do not waste too much time if we already have a good match: 
      if( s.prev_length >= s.good_match )
      {
        // When the held match is already at least good_match bytes long, only a quarter of the
        // chain is searched.
        chain_length >>= 2;
      }
      // The code is optimized for HASH_BITS >= 8 and MAX_MATCH-2 multiple of 16.
      // It is easy to get rid of this optimization if necessary.
      Debug.Assert(( s.hash_bits >= 8 ) && ( ( s.max_match - 2 ) % 16 == 0 ), "Code too clever");

      // In case read_buf() is at end
      if( nice_match > (int)s.lookahead )
        nice_match = (int)s.lookahead;

      Debug.Assert(( s.strstart <= s.window_size - s.min_lookahead ), "need lookahead");

      do
      {
        Debug.Assert(( cur_match < s.strstart ), "no future");

        match = cur_match;
        // Skip to next match if the match length cannot increase or if the match length is so

        if( s.window[match + best_len] != scan_end
          || s.window[match + best_len - 1] != scan_end1
          || s.window[match] != s.window[scan]
          || s.window[++match] != s.window[scan + 1] )
        {
          continue;
        }

        // The check at best_len-1 can be removed because it will be made
        // again later. (This heuristic is not always a win.)
        // It is not necessary to compare scan[2] and match[2] since they
        // are always equal when the other bytes match, given that
        // the hash keys are equal and that HASH_BITS >= 8.

        // Start comparing, 8 octets by 8 octets
        scan += 2;
        match++;
        System.Diagnostics.Debug.Assert(s.window[scan] == s.window[match], "match[2]?");

        // This compares eight bytes per pass and checks strend once per pass. It can run up to 7
        // bytes past strend, which the 262-byte lookahead margin keeps inside the window.
        do 
        {
          if (s.window[++scan] == s.window[++match]) 
          {
            if (s.window[++scan] == s.window[++match]) 
            {
              if (s.window[++scan] == s.window[++match]) 
              {
                if (s.window[++scan] == s.window[++match]) 
                {
                  if (s.window[++scan] == s.window[++match]) 
                  {
                    if (s.window[++scan] == s.window[++match])
                    {
                      if (s.window[++scan] == s.window[++match]) 
                      {
                        if (s.window[++scan] == s.window[++match]) 
                        {
                          if (scan < strend) 
                            continue;
                        }
                      }
                    }
                  }
                }
              }
            }
          }
          break;
        } 
        while(true);

        /* We check for insufficient lookahead only every 8th comparison;
        * the 256th check will be made at strstart+258.
        */

        Debug.Assert(( scan <= s.window_size - 1 ), "wild scan");

        // scan ends on the first mismatching byte or at the limit. The length is 258 minus the
        // bytes short of strend. For example, scan at strstart + 10 gives 258 - 248 = 10.
        len = (int)( s.max_match - ( strend - scan ) );
        // scan is reset to strstart for the next candidate.
        scan = strend - s.max_match;

        // Keep the longest match, and if at least nice_match byte is reached, check for next match

        // len > best_len ?
        if( len > best_len )
        {
          s.match_start = cur_match;
          best_len = len;
          // Reaching nice_match ends the search early.
          if( best_len >= nice_match ) // best_len >= nice_match ?
            break; // Yes: break, we do not look for a better location
          scan_end1 = s.window[scan + best_len - 1]; // No: update variables
          scan_end = s.window[scan + best_len];
          // Look for a better string offset
        }

      }
      while( ( ( cur_match = s.prev[cur_match & wmask] ) > limit ) && ( --chain_length != 0 ) ); 

      // The last match can run past the real data into stale window bytes, so the result is capped
      // at lookahead.
      return ((int)best_len > (int)s.lookahead) ? s.lookahead : (uint)best_len;
    }

    /// <summary>
    /// Moves up to size bytes of input into buf at startindex and updates the input counters. The
    /// checksum covers the bytes only for zlib-wrapped streams.
    /// </summary>
    static int read_buf( z_stream_s strm, byte[] buf, uint startindex, uint size )
    {
      uint len = strm.avail_in;

      if( len > size )
        len = size;

      if( len == 0 )
        return 0;

      strm.avail_in -= len;

      if( ( (internal_state)strm.state ).noheader == 0 )
      {
        strm.adler = XZLib.Adler32( strm.adler, strm.next_in, strm.next_in_index, len );
      }

      Array.Copy( strm.next_in, (int)strm.next_in_index, buf, (int)startindex, (int)len );

      strm.next_in_index += len;
      strm.total_in += len;

      return (int)len;
    }

    /// <summary>
    /// Clears the hash table by filling it with zeros.
    /// </summary>
    /// <param name="s"></param>
    private static void CLEAR_HASH( internal_state s )
    {
      // Every entry, including the last, is zeroed by the loop that follows.
      s.head[ s.hash_size - 1 ] = 0;

      for( int i = 0 ; i < s.head.Length ; i++ )
        s.head[ i ] = 0;
    }

    /// <summary>
    /// Emits window[block_start, strstart) as a block and starts the next block at strstart. When
    /// block_start is negative, the data has slid out, so no window is passed.
    /// </summary>
    private static void FLUSH_BLOCK_ONLY( internal_state s, bool eof )
    {
      Tree._tr_flush_block( s, ( s.block_start >= 0L ? s.window : null ),
                           s.block_start, (uint)( s.strstart - s.block_start ), eof );
      s.block_start = (int)s.strstart;
      flush_pending( s.strm );

    }

    static uint MAX_DIST( internal_state s )
    {
      return s.w_size - (uint)Constant.MIN_LOOKAHEAD;
    }

    /// <summary>
    /// Shifts the old hash left and mixes in the new byte, keeping hash_bits bits. With shift 5 and
    /// 15 bits, a byte is shifted out of the key after three updates.
    /// </summary>
    private static void UPDATE_HASH( internal_state s, ref uint h, byte c )
    {
      h = ( ( ( h ) << (int)( s.hash_shift ) ) ^ c ) & s.hash_mask;
    }

    #region _tr_tally

    private static void _tr_tally_lit( internal_state s, byte c, ref bool flush )
    {
      flush = _tr_tally( s, 0, c );
    }
    private static void _tr_tally_dist( internal_state s, uint distance, uint length, ref bool flush )
    {
      flush = _tr_tally( s, distance, length );
    }

    #endregion


    /// <summary>
    /// Maps ReturnCode to z_errmsg by 2 - code. For example, Z_BUF_ERROR (-5) maps to entry 7.
    /// </summary>
    private static string ERR_MSG( ReturnCode err )
    {
      return XDeflate.z_errmsg[2 - (int)err];
    }

    /// <summary>
    /// Insert string str in the dictionary and set match_head to the previous head
    /// of the hash chain (the most recent string with same hash key). Return
    /// the new head of the hash chain.
    /// IN  assertion: all calls to to INSERT_STRING are made with consecutive
    ///    input characters and the first MIN_MATCH bytes of str are valid
    ///    (except for the last MIN_MATCH-1 bytes of the input file).
    /// </summary>
    /// <param name="s"></param>
    /// <param name="str"></param>
    /// <param name="match_head"></param>
    /// <returns></returns>
    private static uint INSERT_STRING( internal_state s, uint str, ref uint match_head )
    {
      // The hash is advanced with the third byte of the string, which extends the hash already
      // built from the first two bytes.
      UPDATE_HASH( s, ref s.ins_h, s.window[str + 2] );

      // The new string links to the old chain head. prev is indexed modulo w_size, so entries for
      // positions more than w_size back get overwritten.
      s.prev[str & s.w_mask] = s.head[s.ins_h];

      ushort tempShortUInt = s.head[s.ins_h];

      match_head = tempShortUInt;

      // The position fits in a ushort because window positions are below 2 * w_size, which is at
      // most 65536.
      tempShortUInt = (ushort)str;
      s.head[s.ins_h] = tempShortUInt;

      return tempShortUInt;
    }
  }
}
