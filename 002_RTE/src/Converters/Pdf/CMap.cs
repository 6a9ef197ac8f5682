/*
 * Supplies ready-made CMap name objects, grouped by script in nested classes, for use as a
 * composite font's Encoding. Each CMap is only a PDF name, and the H and V suffixes select
 * horizontal and vertical writing.
 */
namespace RTE.Converters.Pdf
{
    class CMap : PdfName
    {
        public CMap(string name) : base(name) { }

        #region Generic
        internal class Generic
        {
            /// <summary>
            /// These are single shared instances, so every font that uses one holds the same
            /// object.
            /// </summary>
            public static readonly CMap Identity_H = new CMap("Identity-H");
            public static readonly CMap Identity_V = new CMap("Identity-V");
        }
        #endregion

        #region ChineseSimplified
        internal class ChineseSimplified
        {
            public static readonly CMap GB_EUC_H = new CMap("GB-EUC-H");
            public static readonly CMap GB_EUC_V = new CMap("GB-EUC-V");
            public static readonly CMap GBK_EUC_H = new CMap("GBK-EUC-H");
            public static readonly CMap GBK_EUC_V = new CMap("GBK-EUC-V");
            public static readonly CMap UniGB_UCS2_H = new CMap("UniGB-UCS2-H");
            public static readonly CMap UniGB_UCS2_V = new CMap("UniGB-UCS2-V");
            public static readonly CMap UniGB_UTF16_H = new CMap("UniGB-UTF16-H");
            public static readonly CMap UniGB_UTF16_V = new CMap("UniGB-UTF16-V");
        }
        #endregion
    }
}
