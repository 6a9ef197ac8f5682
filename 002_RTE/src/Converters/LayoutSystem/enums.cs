/*
 * Layout enums and a bounding-box contract for positioning content. Alignment is a bit mask, and
 * the other enums are plain ordinal choices. IBound exposes edges and size, and only Bottom can be
 * set.
 */
namespace RTE.Converters.LayoutSystem
{
    using System;

    public enum BackgroundRepeat
    {
        None,
        X,
        Y,
        XY
    }

    /// <summary>
    /// Horizontal bits 1, 2 and 4 combine with vertical bits 8, 16 and 32 by OR, so TopLeft is 8 |
    /// 1 = 9 and BottomRight is 32 | 4 = 36.
    /// </summary>
    [Flags]
    public enum Alignment
    {
        Left = 1,
        Center = 2,
        Right = 4,
        Top = 8,
        Middle = 16,
        Bottom = 32,
        TopLeft = 9,
        TopCenter = 10,
        TopRight = 12,
        MiddleLeft = 17,
        MiddleCenter = 18,
        MiddleRight = 20,
        BottomLeft = 33,
        BottomCenter = 34,
        BottomRight = 36
    }

    public enum LeadingSymbol
    {
        None,
        Disc,
        Circle,
        Square,
        Decimal,
        LowerAlpha,
        UpperAlpha,
        LowerRoman,
        UpperRoman
    }

    public enum Floating
    {
        None,
        Left,
        Right
    }

    public enum OverflowBehavior
    {
        PageBreak,
        Hidden,
        Flowout,
        ChageLocation,
        StretchContainer,
        ShrinkSelf
    }

    public interface IBound
    {
        float Left { get; }
        float Right { get; }
        float Top { get; }
        float Bottom { get; set; }
        float Width { get; }
        float Height { get; }
    }
}
