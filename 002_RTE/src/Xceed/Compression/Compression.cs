/*
 * Declares compression levels and methods, numbered as in zlib and ZIP.
 */
namespace Xceed.Compression
{
	public enum CompressionLevel
	{
		None = 0,
		Lowest = 1,
		Normal = 6,
		Highest = 9
	}

	public enum CompressionMethod
	{
		Stored = 0,
		Deflated = 8,
		Deflated64 = 9
	}
}
