/*
 * Declares engine constants for data type, flush mode, level and strategy, with zlib's own names
 * and values.
 */
namespace Xceed.Compression.CompressionEngine.Managed
{
	internal enum DataTypeValue
	{
		Z_BINARY = 0,
		Z_ASCII = 1,
		Z_UNKNOWN = 2
	}

	internal enum FlushValue
	{
		Z_NO_FLUSH = 0,
		Z_PARTIAL_FLUSH = 1,
		Z_SYNC_FLUSH = 2,
		Z_FULL_FLUSH = 3,
		Z_FINISH = 4
	}

	/// <summary>
	/// This is a separate type from the public Xceed.Compression.CompressionLevel, despite the
	/// shared name.
	/// </summary>
	internal enum CompressionLevel
	{
		Z_NO_COMPRESSION = 0,
		Z_BEST_SPEED = 1,
		Z_BEST_COMPRESSION = 9,
		Z_DEFAULT_COMPRESSION = -1
	}

	internal enum CompressionStrategy
	{
		Z_FILTERED = 1,
		Z_HUFFMAN_ONLY = 2,
		Z_DEFAULT_STRATEGY = 0
	}
}
