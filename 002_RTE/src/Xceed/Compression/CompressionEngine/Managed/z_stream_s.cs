namespace Xceed.Compression.CompressionEngine.Managed
{
	/// <summary>
	/// Carries buffers, positions and counters across calls; input and output are arrays plus an
	/// index, not pointers.
	/// </summary>
	internal class z_stream_s
	{
		// next input byte
		internal byte[] next_in;
		/// <summary>
		/// Position in next_in of the next byte to read; it advances in step as avail_in shrinks.
		/// </summary>
		internal uint next_in_index;
		// number of bytes available at next_in
		internal uint avail_in;
		// total nb of input bytes read so far
		internal ulong total_in;

		// next output byte should be put there
		internal byte[] next_out;
		/// <summary>
		/// Position in next_out of the next byte to write; avail_out counts the free bytes after
		/// it.
		/// </summary>
		internal uint next_out_index;
		// remaining free space at next_out
		internal uint avail_out;
		// total nb of bytes output so far
		internal ulong total_out;

		// last error message, NULL if no error
		internal string msg;
		// not visible by applications
		internal internal_state state;

		// best guess about the data type: ascii or binary
		internal DataTypeValue data_type;
		// adler32 value of the uncompressed data
		internal uint adler;
	};
}
