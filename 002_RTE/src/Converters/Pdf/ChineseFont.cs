/*
 * Builds a Type0 composite font for Chinese text along with the dictionary types it is made of:
 * the descendant CID font, its font descriptor and style, and the W glyph-width array. The
 * ChineseFont constructor assembles a CIDFont and gives it the shared CIDSystemInfo, a fresh
 * descriptor and a width table. It then installs that font as the single descendant and sets the
 * UniGB-UTF16-H CMap as the encoding. Each class here is a thin typed view over PDF dictionary or
 * array entries, so reading a missing entry yields a default instead of an error.
 */
using System;
using System.Text;

namespace RTE.Converters.Pdf
{
    #region ChineseFont
    class ChineseFont : CompositeFont
    {
        #region static fields
        /// <summary>
        /// The cidinfo object is shared by every ChineseFont instance, so a change made through one
        /// font shows up in all of them. Each font gets its own descriptor, because each assignment
        /// to FontDescriptor overwrites that descriptor's FontName.
        /// </summary>
        public static CIDSystemInfo cidinfo = new CIDSystemInfo();
        public static CIDFontDescriptor fontdesc = new CIDFontDescriptor();
        private static FontDescriptor romanfontdesc = new FontDescriptor();

        /// <summary>
        /// The three ready-made fonts differ only in their PostScript name, which becomes the
        /// BaseFont of both the descendant and the composite font.
        /// </summary>
        public static readonly ChineseFont AdobeMing = new ChineseFont("AdobeMingStd-Light");
        public static readonly ChineseFont AdobeSong = new ChineseFont("AdobeSongStd-Light");
        public static readonly ChineseFont AdobeSongAcro = new ChineseFont("AdobeSongStd-Light-Acro");
        #endregion

        #region static constructor
        /// <summary>
        /// This body runs after every static field initializer above, including the three fonts.
        /// Those fonts therefore already hold cidinfo when its Registry, Ordering and Supplement
        /// are filled in here, and they rely on sharing that object to carry the values.
        /// </summary>
        static ChineseFont()
        {
            cidinfo.Registry = "Adobe";
            cidinfo.Ordering = "GB1";
            cidinfo.Supplement = 4;

            // The static fontdesc gets the same flags and bounding box that the constructor gives
            // each instance descriptor.
            fontdesc.Flags = FontDescriptorFlag.Serif | FontDescriptorFlag.Nonsymbolic;
            fontdesc.FontBBox = new PdfRectangle(-134.0, -254.0, 1135.0, 1159.0);
        }
        #endregion

        #region constructors
        /// <summary>
        /// Builds the descendant CID font first and attaches it afterwards. The order matters
        /// because BaseFont must be set before the descriptor is assigned and before DescendantFont
        /// copies it up to this composite font.
        /// </summary>
        public ChineseFont(string PostScriptName)
        {
            CIDFont ChineseFont = new CIDFont(CIDFontType.CIDFontType0);
            ChineseFont.BaseFont = PostScriptName;
            // This is the shared static object, not a copy made for this font.
            ChineseFont.CIDSystemInfo = cidinfo;
            CIDFontDescriptor descriptor = new CIDFontDescriptor();
            descriptor.Flags = FontDescriptorFlag.Serif | FontDescriptorFlag.Nonsymbolic;
            descriptor.FontBBox = new PdfRectangle(-134.0, -254.0, 1135.0, 1159.0);
            // The setter writes BaseFont into the descriptor's FontName, which is why BaseFont is
            // assigned above first.
            ChineseFont.FontDescriptor = descriptor;
            // Any CID not covered by the width groups below gets this width of 1000.
            ChineseFont.DefaultGlyphWidth = 1000;
            // Groups use both W-array forms: a start CID followed by a bracketed list covers one
            // consecutive CID per value, and a first-last pair shares one width. For example, the
            // group at 0 lists 9 widths and so covers CIDs 0 to 8, and the range group continues
            // at 9. The 48-value group at 32 covers 32 to 79, and the 14-value group at 82 covers
            // 82 to 95. CIDs in the gaps, such as 96 to 22352 and 22355 to 22356, use the default
            // width.
            CIDFontWidths widths = new CIDFontWidths();
            widths.AddGroup(0, "[1000 207 270 342 467 462 797 710 239]");
            widths.AddGroup(9, 10, 374);
            widths.AddGroup(11, "[423 605 238 375 238 334]");
            widths.AddGroup(17, 26, 462);
            widths.AddGroup(27, 28, 238);
            widths.AddGroup(29, 31, 605);
            widths.AddGroup(32, "[344 748 684 560 695 739 563 511 729 793 318 312 666 526 896 758 772 544 772 628 465 607 753 711 972 647 620 607 374 333 374 606 500 239 417 503 427 529 415 264 444 518 241 230 495 228 793 527]");
            widths.AddGroup(80, 81, 524);
            widths.AddGroup(82, "[504 338 336 277 517 450 652 466 452 407 370 258 370 605]");
            widths.AddGroup(22353, 22354, 462);
            widths.AddGroup(22357, "[500]");
            ChineseFont.GlyphWidths = widths;

            // Replaces the descendant array with this one font and copies its BaseFont up to the
            // composite font.
            DescendantFont = ChineseFont;

            // UniGB-UTF16-H maps UTF-16 codes to CIDs for horizontal writing, matching the GB1
            // ordering set in the static constructor.
            Encoding = CMap.ChineseSimplified.UniGB_UTF16_H;
        }
        #endregion
    }
    #endregion

    #region CIDFont
    /// <summary>
    /// Descendant CID font dictionary. The constructor passes the name of the CIDFontType member to
    /// PdfFont, the same argument through which the other font classes give their subtype.
    /// </summary>
    class CIDFont : PdfFont
    {
        #region constructors
        public CIDFont(CIDFontType CIDFontType) : base(CIDFontType.ToString())
        { }
        #endregion

        #region properties
        public CIDSystemInfo CIDSystemInfo
        {
            get { return this["CIDSystemInfo"] as CIDSystemInfo; }
            set { this["CIDSystemInfo"] = value; }
        }
        public CIDFontDescriptor FontDescriptor
        {
            get { return this["FontDescriptor"] as CIDFontDescriptor; }
            // Stamps the current BaseFont into the descriptor as FontName before storing it, so
            // BaseFont has to be set first, and a later BaseFont change is not carried over. A
            // null value throws before anything is stored.
            set
            {
                value.FontName = BaseFont;
                this["FontDescriptor"] = value;
            }
        }
        public int DefaultGlyphWidth
        {
            // Falls back to 1000 when DW is absent, which is the PDF default for CID fonts, unlike
            // the 0 that most other integer getters here return.
            get
            {
                PdfInteger value = this["DW"] as PdfInteger;
                if (value != null)
                    return value.Value;
                else
                    return 1000;
            }
            set { this["DW"] = new PdfInteger(value); }
        }
        public CIDFontWidths GlyphWidths
        {
            get { return this["W"] as CIDFontWidths; }
            set { this["W"] = value; }
        }
        /// <summary>
        /// ChineseFont leaves DW2 and W2, the vertical metrics, unset, so these getters return null
        /// for its fonts.
        /// </summary>
        public PdfArray DefaultVerticalMetrics
        {
            get { return this["DW2"] as PdfArray; }
            set { this["DW2"] = value; }
        }
        public PdfArray VerticalMetrics
        {
            get { return this["W2"] as PdfArray; }
            set { this["W2"] = value; }
        }
        /// <summary>
        /// CIDToGIDMap and CIDToGIDMapStream share one key, so a name and a stream replace each
        /// other.
        /// </summary>
        public PdfName CIDToGIDMap
        {
            get { return this["CIDToGIDMap"] as PdfName; }
            set { this["CIDToGIDMap"] = value; }
        }
        public PdfStream CIDToGIDMapStream
        {
            get { return this["CIDToGIDMap"] as PdfStream; }
            set { this["CIDToGIDMap"] = value; }
        }
        #endregion
    }
    #endregion

    #region FontDescriptor
    /// <summary>
    /// Font descriptor dictionary. Each getter returns 0, an empty string, null or a named default
    /// when its entry is missing or holds another type, so callers cannot tell an absent entry from
    /// one set to that default.
    /// </summary>
    class FontDescriptor : PdfDictionary
    {
        #region constructors
        public FontDescriptor() : base("FontDescriptor") { }
        #endregion

        #region font descriptor members
        public string FontName
        {
            get
            {
                PdfName value = this["FontName"] as PdfName;
                if (value != null)
                    return value.Name;
                else
                    return string.Empty;
            }
            set { this["FontName"] = new PdfName(value); }
        }
        /// <summary>
        /// Stored as the integer value of the flag set. The getter casts it back, so bits with no
        /// enum member survive the round trip.
        /// </summary>
        public FontDescriptorFlag Flags
        {
            get
            {
                PdfInteger value = this["Flags"] as PdfInteger;
                if (value != null)
                    return (FontDescriptorFlag)value.Value;
                else
                    return FontDescriptorFlag.None;
            }
            set { this["Flags"] = new PdfInteger(Convert.ToInt32(value)); }
        }
        public int ItalicAngle
        {
            get
            {
                PdfInteger value = this["ItalicAngle"] as PdfInteger;
                if (value != null)
                    return value.Value;
                else
                    return 0;
            }
            set { this["ItalicAngle"] = new PdfInteger(value); }
        }
        public PdfRectangle FontBBox
        {
            get { return this["FontBBox"] as PdfRectangle; }
            set { this["FontBBox"] = value; }
        }
        public int Ascent
        {
            get
            {
                PdfInteger value = this["Ascent"] as PdfInteger;
                if (value != null)
                    return value.Value;
                else
                    return 0;
            }
            set { this["Ascent"] = new PdfInteger(value); }
        }
        public int Descent
        {
            get
            {
                PdfInteger value = this["Descent"] as PdfInteger;
                if (value != null)
                    return value.Value;
                else
                    return 0;
            }
            set { this["Descent"] = new PdfInteger(value); }
        }
        public int StemV
        {
            get
            {
                PdfInteger value = this["StemV"] as PdfInteger;
                if (value != null)
                    return value.Value;
                else
                    return 0;
            }
            set { this["StemV"] = new PdfInteger(value); }
        }
        public int CapHeight
        {
            get
            {
                PdfInteger value = this["CapHeight"] as PdfInteger;
                if (value != null)
                    return value.Value;
                else
                    return 0;
            }
            set { this["CapHeight"] = new PdfInteger(value); }
        }
        public string FontFamily
        {
            get
            {
                PdfString value = this["FontFamily"] as PdfString;
                if (value != null)
                    return value.Text;
                else
                    return string.Empty;
            }
            set { this["FontFamily"] = new PdfString(value); }
        }
        /// <summary>
        /// Stored as a PDF name holding the enum member's name. A name that is not a FontStretch
        /// member makes Enum.Parse throw an ArgumentException.
        /// </summary>
        public FontStretch FontStretch
        {
            get
            {
                PdfName value = this["FontStretch"] as PdfName;
                if (value != null)
                    return (FontStretch)Enum.Parse(typeof(FontStretch), value.Name);
                else
                    return FontStretch.Normal;
            }
            set { this["FontStretch"] = new PdfName(value.ToString()); }
        }
        public int FontWeight
        {
            get
            {
                PdfInteger value = this["FontWeight"] as PdfInteger;
                if (value != null)
                    return value.Value;
                else
                    return 0;
            }
            set { this["FontWeight"] = new PdfInteger(value); }
        }
        public int Leading
        {
            get
            {
                PdfInteger value = this["Leading"] as PdfInteger;
                if (value != null)
                    return value.Value;
                else
                    return 0;
            }
            set { this["Leading"] = new PdfInteger(value); }
        }
        public int XHeight
        {
            get
            {
                PdfInteger value = this["XHeight"] as PdfInteger;
                if (value != null)
                    return value.Value;
                else
                    return 0;
            }
            set { this["XHeight"] = new PdfInteger(value); }
        }
        public int StemH
        {
            get
            {
                PdfInteger value = this["StemH"] as PdfInteger;
                if (value != null)
                    return value.Value;
                else
                    return 0;
            }
            set { this["StemH"] = new PdfInteger(value); }
        }
        public int AvgWidth
        {
            get
            {
                PdfInteger value = this["AvgWidth"] as PdfInteger;
                if (value != null)
                    return value.Value;
                else
                    return 0;
            }
            set { this["AvgWidth"] = new PdfInteger(value); }
        }
        public int MaxWidth
        {
            get
            {
                PdfInteger value = this["MaxWidth"] as PdfInteger;
                if (value != null)
                    return value.Value;
                else
                    return 0;
            }
            set { this["MaxWidth"] = new PdfInteger(value); }
        }
        public int MissingWidth
        {
            get
            {
                PdfInteger value = this["MissingWidth"] as PdfInteger;
                if (value != null)
                    return value.Value;
                else
                    return 0;
            }
            set { this["MissingWidth"] = new PdfInteger(value); }
        }

        public PdfStream FontFile
        {
            get { return this["FontFile"] as PdfStream; }
            set { this["FontFile"] = value; }
        }
        public PdfStream FontFile2
        {
            get { return this["FontFile2"] as PdfStream; }
            set { this["FontFile2"] = value; }
        }
        public PdfStream FontFile3
        {
            get { return this["FontFile3"] as PdfStream; }
            set { this["FontFile3"] = value; }
        }
        public string CharSet
        {
            get
            {
                PdfString value = this["CharSet"] as PdfString;
                if (value != null)
                    return value.Text;
                else
                    return string.Empty;
            }
            set { this["CharSet"] = new PdfString(value); }
        }
        #endregion
    }
    #endregion

    #region CIDFontDescriptor
    /// <summary>
    /// Extends the font descriptor with the CID-specific Style, Lang and CIDSet entries.
    /// </summary>
    class CIDFontDescriptor : FontDescriptor
    {
        #region constructors
        public CIDFontDescriptor() : base() { }
        #endregion

        #region properties
        public CIDFontStyle Style
        {
            // Unlike the other getters, reading Style creates and stores an empty CIDFontStyle
            // when none is present, so reading it alone adds a Style entry to the dictionary.
            get
            {
                CIDFontStyle style = this["Style"] as CIDFontStyle;
                if (style == null)
                {
                    style = new CIDFontStyle();
                    this["Style"] = style;
                }
                return style;
            }
            set { this["Style"] = value; }
        }
        public string Lang
        {
            get
            {
                PdfName value = this["Lang"] as PdfName;
                if (value != null)
                    return value.Name;
                else
                    return string.Empty;
            }
            set { this["Lang"] = new PdfName(value); }
        }

        public PdfStream CIDSet
        {
            get { return this["CIDSet"] as PdfStream; }
            set { this["CIDSet"] = value; }
        }
        #endregion
    }
    #endregion

    #region CIDFontStyle
    class CIDFontStyle : PdfDictionary
    {
        #region constructors
        public CIDFontStyle() { }
        #endregion

        #region properties
        public PdfHexString Panose
        {
            get { return this["Panose"] as PdfHexString; }
            set { this["Panose"] = value; }
        }
        #endregion
    }
    #endregion

    #region CIDFontWidths
    /// <summary>
    /// Builds the W array of a CID font. Each AddGroup call appends one group to the end of the
    /// flat array, so groups appear in call order.
    /// </summary>
    class CIDFontWidths : PdfArray
    {
        #region constructors
        public CIDFontWidths() : base() { }
        #endregion

        #region methods
        /// <summary>
        /// Appends the start CID followed by a nested array with one integer per width, so n widths
        /// cover CIDs startChar to startChar + n - 1, and an empty array covers none.
        /// </summary>
        public void AddGroup(int startChar, int[] widths)
        {
            base.Add(new PdfInteger(startChar));
            PdfArray widthsArray = new PdfArray();
            foreach (int width in widths)
            {
                widthsArray.Add(new PdfInteger(width));
            }
            base.Add(widthsArray);
        }

        /// <summary>
        /// Uses the same form as the int[] overload, but PdfArray.ParseIntegerArray parses the
        /// bracketed list from text. For example, "[500]" at 22357 gives CID 22357 a width of 500.
        /// </summary>
        public void AddGroup(int startChar, string widths)
        {
            base.Add(new PdfInteger(startChar));
            PdfArray widthsArray = PdfArray.ParseIntegerArray(widths);
            base.Add(widthsArray);
        }

        /// <summary>
        /// Appends three bare integers, giving every CID from firstChar to lastChar inclusive the
        /// same width. For example, (17, 26, 462) covers ten CIDs.
        /// </summary>
        public void AddGroup(int firstChar, int lastChar, int width)
        {
            base.Add(new PdfInteger(firstChar));
            base.Add(new PdfInteger(lastChar));
            base.Add(new PdfInteger(width));
        }
        #endregion
    }
    #endregion
}
