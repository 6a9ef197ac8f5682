/*
 * Enumerations and one interface describing PDF document settings: encryption key size, viewer
 * page mode and layout, font traits, colour spaces, line styles, annotation and border appearance,
 * stream filters and rendering intents. Most enums are plain ordinals whose member names mirror
 * PDF names. The key sizes and the three flag sets carry explicit numeric values instead.
 */
namespace RTE.Converters.Pdf
{
    using System;

    /// <summary>
    /// Each value equals the key length in bits, written in a mix of decimal and hex: 0x30 is 48
    /// and 0x80 is 128, so sizes step by 8 from 40 to 128.
    /// </summary>
    public enum EncryptionKeySize
    {
        EncryptKey40Bit = 40,
        EncryptKey48Bit = 0x30,
        EncryptKey56Bit = 0x38,
        EncryptKey64Bit = 0x40,
        EncryptKey72Bit = 0x48,
        EncryptKey80Bit = 80,
        EncryptKey88Bit = 0x58,
        EncryptKey96Bit = 0x60,
        EncryptKey104Bit = 0x68,
        EncryptKey112Bit = 0x70,
        EncryptKey120Bit = 0x78,
        EncryptKey128Bit = 0x80
    }

    public enum PageMode
    {
        UseNone,
        UseOutlines,
        UseThumbs,
        FullScreen,
        UseOC,
        UseAttachments
    }

    public enum PageLayout
    {
        SinglePage,
        OneColumn,
        TwoColumnLeft,
        TwoColumnRight,
        TwoPageLeft,
        TwoPageRight
    }

    public enum TextDirection
    {
        L2R,
        R2L
    }

    /// <summary>
    /// Normal is zero, so Bold | Italic = 3 means bold italic, and Normal means neither bit is set.
    /// </summary>
    [Flags]
    public enum FontStyle
    {
        Normal = 0,
        Italic = 1,
        Bold = 2
    }

    public enum FontStretch
    {
        UltraCondensed,
        ExtraCondensed,
        Condensed,
        SemiCondensed,
        Normal,
        SemiExpanded,
        Expanded,
        ExtraExpanded,
        UltraExpanded
    }

    public enum LatinCharacterEncoding
    {
        StandardEncoding,
        MacRomanEncoding,
        MacExpertEncoding,
        WinAnsiEncoding
    }

    public enum CIDFontType
    {
        CIDFontType0,
        CIDFontType2
    }

    public enum ColorSpace
    {
        DeviceGray,
        DeviceRGB,
        DeviceCMYK
    }

    public enum LineCapStyle
    {
        Butt,
        Round,
        Square
    }

    public enum LineJoinStyle
    {
        Miter,
        Round,
        Bevel
    }

    public enum HighlightingMode
    {
        None,
        Invert,
        Outline,
        Push
    }

    public enum BorderStyle
    {
        Solid,
        Dashed,
        Beveled,
        Inset,
        Underline
    }

    public enum PageBoundary
    {
        MediaBox,
        CropBox,
        BleedBox,
        TrimBox,
        ArtBox
    }

    /// <summary>
    /// Values are the PDF font descriptor flag bits: bit 1 is FixedPitch (1), bit 6 is Nonsymbolic
    /// (0x20) and bit 19 is ForceBold (0x40000); 0x10 has no member here.
    /// </summary>
    [Flags]
    public enum FontDescriptorFlag
    {
        None = 0,
        FixedPitch = 1,
        Serif = 2,
        Symbolic = 4,
        Script = 8,
        Nonsymbolic = 0x20,
        Italic = 0x40,
        AllCap = 0x10000,
        SmallCap = 0x20000,
        ForceBold = 0x40000
    }

    /// <summary>
    /// Each member is a single bit from 1 up to 0x100, matching the nine PDF annotation flag bits,
    /// and members combine with OR.
    /// </summary>
    [Flags]
    public enum AnnotationFlag
    {
        None = 0,
        Invisible = 1,
        Hidden = 2,
        Print = 4,
        NoZoom = 8,
        NoRotate = 0x10,
        NoView = 0x20,
        ReadOnly = 0x40,
        Locked = 0x80,
        ToggleNoView = 0x100
    }

    /// <summary>
    /// Member names match the standard PDF stream filter names, numbered zero to nine in
    /// declaration order.
    /// </summary>
    public enum StreamFilter
    {
        ASCIIHexDecode,
        ASCII85Decode,
        LZWDecode,
        FlateDecode,
        RunLengthDecode,
        CCITTFaxDecode,
        JBIG2Decode,
        DCTDecode,
        JPXDecode,
        Crypt
    }

    /// <summary>
    /// True is zero, so an unassigned HasValue field reads as True, not Unknown.
    /// </summary>
    public enum HasValue
    {
        True,
        False,
        Unknown
    }

    public enum Switch
    {
        ON,
        OFF
    }

    public enum UsageEvent
    {
        View,
        Print,
        Export
    }

    public enum PrintScaling
    {
        None,
        AppDefault
    }

    public enum RenderingIntent
    {
        AbsoluteColorimetric,
        RelativeColorimetric,
        Saturation,
        Perceptual
    }

    /// <summary>
    /// Implemented by values that write themselves as operands into a content stream through a
    /// PdfWriter.
    /// </summary>
    internal interface IOperand
    {
        void OutputToContentStream(PdfWriter writer);
    }
}
