/*
 * Declares the two checksum kinds, Adler-32 and CRC-32, numbered 0 and 1.
 */
namespace Xceed.Compression.Formats
{
	public enum ChecksumType
	{
		Adler32,
		CRC32
	}
}
