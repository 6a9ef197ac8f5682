/*
 * Type0 composite font dictionary. It keeps its glyph data in a single descendant CID font and its
 * encoding as either a CMap name or an embedded CMap stream under one shared key.
 */
using System.Text;

namespace RTE.Converters.Pdf
{
    class CompositeFont : PdfFont
    {
        #region constructors
        public CompositeFont() : base("Type0")
        {
            // The array is created here so DescendantFont has an array to read from the start.
            DescendantFonts = new PdfArray();
        }
        #endregion

        #region properties
        public CMap Encoding
        {
            get { return this["Encoding"] as CMap; }
            set { this["Encoding"] = value; }
        }
        public CMapStream EncodingStream
        {
            get { return this["Encoding"] as CMapStream; }
            set { this["Encoding"] = value; }
        }
        public CIDFont DescendantFont
        {
            get
            {
                if (DescendantFonts.Length > 0)
                    return DescendantFonts[0] as CIDFont;
                else
                    return null;
            }
            // Keeps exactly one descendant and copies its BaseFont to this font. A null value
            // throws on the BaseFont read after the array has already been cleared.
            set
            {
                DescendantFonts.Clear();
                DescendantFonts.Add(value);
                BaseFont = value.BaseFont;
            }
        }
        internal PdfArray DescendantFonts
        {
            get { return this["DescendantFonts"] as PdfArray; }
            set { this["DescendantFonts"] = value; }
        }
        #endregion
    }
}
