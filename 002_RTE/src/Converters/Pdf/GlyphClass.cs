/*
 * Holds a fixed set of named glyph classes as shared static instances. Each instance carries only
 * its name and returns it from ToString.
 */
namespace RTE.Converters.Pdf
{
    /// <summary>
    /// Equals is not overridden, so instances compare by reference, and a new GlyphClass("Kana")
    /// does not equal GlyphClass.Kana.
    /// </summary>
    class GlyphClass
    {
        #region static fields
        public static readonly GlyphClass Alphabetic = new GlyphClass("Alphabetic");
        public static readonly GlyphClass Dingbats = new GlyphClass("Dingbats");
        public static readonly GlyphClass Generic = new GlyphClass("Generic");
        public static readonly GlyphClass Hanzi = new GlyphClass("Hanzi");
        public static readonly GlyphClass HRoman = new GlyphClass("HRoman");
        public static readonly GlyphClass HRomanRot = new GlyphClass("HRomanRot");
        public static readonly GlyphClass Kana = new GlyphClass("Kana");
        public static readonly GlyphClass Proportional = new GlyphClass("Proportional");
        public static readonly GlyphClass ProportionalRot = new GlyphClass("ProportionalRot");
        #endregion

        #region public fields
        public readonly string ClassName;
        #endregion

        #region constructors
        /// <summary>
        /// Any string is accepted, including null, which ToString then returns.
        /// </summary>
        public GlyphClass(string glyphclassName)
        {
            ClassName = glyphclassName;
        }
        #endregion

        #region methods
        public override string ToString()
        {
            return ClassName;
        }
        #endregion
    }
}
