/*
 * TrueType font dictionary whose BaseFont is the given PostScript name and whose Encoding entry
 * holds a FontEncoding dictionary.
 */
using System.Text;

namespace RTE.Converters.Pdf
{
    class TrueTypeFont : PdfFont
    {
        #region constructors
        public TrueTypeFont(string PostScriptName) : base("TrueType")
        {
            BaseFont = PostScriptName;
        }
        #endregion

        #region TrueTypeFont members
        public FontEncoding FontEncoding
        {
            get { return this["Encoding"] as FontEncoding; }
            set { this["Encoding"] = value; }
        }
        #endregion
    }
}
