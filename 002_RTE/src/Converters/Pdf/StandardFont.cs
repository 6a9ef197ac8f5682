/*
 * Provides the fourteen standard PDF Type 1 fonts as shared static instances, each carrying only
 * its PostScript base name. The private constructor allows no other StandardFont to be created, so
 * these fields are the complete set.
 */
namespace RTE.Converters.Pdf
{
    class StandardFont : Type1Font
    {
        #region static members
        public static readonly StandardFont TimesRoman = new StandardFont("Times-Roman");
        public static readonly StandardFont TimesBold = new StandardFont("Times-Bold");
        public static readonly StandardFont TimesItalic = new StandardFont("Times-Italic");
        public static readonly StandardFont TimesBoldItalic = new StandardFont("Times-BoldItalic");
        public static readonly StandardFont Helvetica = new StandardFont("Helvetica");
        public static readonly StandardFont HelveticaBold = new StandardFont("Helvetica-Bold");
        /// <summary>
        /// The Italic-named Helvetica and Courier fields use the Oblique PostScript names, which is
        /// how those families name their slanted styles.
        /// </summary>
        public static readonly StandardFont HelveticaItalic = new StandardFont("Helvetica-Oblique");
        public static readonly StandardFont HelveticaBoldItalic = new StandardFont("Helvetica-BoldOblique");
        public static readonly StandardFont Courier = new StandardFont("Courier");
        public static readonly StandardFont CourierBold = new StandardFont("Courier-Bold");
        public static readonly StandardFont CourierItalic = new StandardFont("Courier-Oblique");
        public static readonly StandardFont CourierBoldItalic = new StandardFont("Courier-BoldOblique");
        public static readonly StandardFont Symbol = new StandardFont("Symbol");
        public static readonly StandardFont ZapfDingbats = new StandardFont("ZapfDingbats");
        #endregion

        #region constructors
        /// <summary>
        /// Passes the name to Type1Font, which stores it as BaseFont under the Type1 subtype.
        /// </summary>
        private StandardFont(string PostScriptName) : base(PostScriptName) { }
        #endregion
    }
}
