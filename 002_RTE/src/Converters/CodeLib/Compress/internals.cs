/*
 * Defines compression method and option choices and a record of four integers for symbol codes.
 * Deflate's 8 matches the zlib header method number. The DeflateFormat block types run from zero
 * to three, in the same order as Deflate's two-bit block type.
 */
namespace RTE.Converters.CodeLib.Compress
{
    public enum CompressionMethod
    {
        Deflate = 8,
        Lzw = 12,
        Reserved = 15
    }

    public enum CompressionOption
    {
        Faster,
        Normal,
        Smaller
    }

    public struct SymbolCode
    {
        public int Code;
        public int Base;
        public int Offset;
        public int ExtraBits;
    }
}

namespace RTE.Converters.CodeLib.Compress.DeflateFormat
{
    public enum BlockType
    {
        NoCompression,
        FixedHuffmanCodes,
        DynamicHuffmanCodes,
        Reserved
    }
}
