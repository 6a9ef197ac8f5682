/*
 * Type 1 font dictionary with typed accessors for the character range, widths, descriptor and
 * encoding, which MMType1Font reuses with its own subtype. The Encoding and FontEncoding
 * properties share one key, so the entry is either a base-encoding name or an encoding dictionary,
 * and setting one replaces the other.
 */
using System;

namespace RTE.Converters.Pdf
{
    class Type1Font : PdfFont
    {
        #region constructors
        public Type1Font(string PostScriptName) : base("Type1") 
        {
            BaseFont = PostScriptName;
        }
        /// <summary>
        /// Copies only the standard font's BaseFont name, not any other entries it holds.
        /// </summary>
        public Type1Font(StandardFont type1font) : base("Type1")
        {
            BaseFont = type1font.BaseFont;
        }
        public Type1Font(string subtype, string PostScriptName) : base(subtype)
        {
            BaseFont = PostScriptName;
        }
        #endregion

        #region Type1Font members
        public int FirstChar
        {
            get
            {
                PdfInteger value = this["FirstChar"] as PdfInteger;
                if (value != null)
                    return value.Value;
                else
                    return 0;
            }
            set { this["FirstChar"] = new PdfInteger(value); }
        }
        public int LastChar
        {
            get
            {
                PdfInteger value = this["LastChar"] as PdfInteger;
                if (value != null)
                    return value.Value;
                else
                    return 0;
            }
            set { this["LastChar"] = new PdfInteger(value); }
        }
        public PdfArray Widths
        {
            get { return this["Widths"] as PdfArray; }
            set { this["Widths"] = value; }
        }

        public FontDescriptor FontDescriptor
        {
            get { return this["FontDescriptor"] as FontDescriptor; }
            // Stamps BaseFont into the descriptor's FontName, which every constructor here has
            // set. A null value throws before anything is stored.
            set
            {
                value.FontName = BaseFont;
                this["FontDescriptor"] = value;
            }
        }
        public LatinCharacterEncoding Encoding
        {
            get
            {
                // Also reads as StandardEncoding when the entry is a FontEncoding dictionary
                // rather than a name.
                PdfName value = this["Encoding"] as PdfName;
                if (value != null)
                    return (LatinCharacterEncoding)Enum.Parse(typeof(LatinCharacterEncoding), value.Name);
                else
                    return LatinCharacterEncoding.StandardEncoding;
            }
            set
            {
                // Setting StandardEncoding or an undefined value changes nothing, so any earlier
                // entry, whether a name or a dictionary, stays in place.
                if(Enum.IsDefined(typeof(LatinCharacterEncoding), value) && value != LatinCharacterEncoding.StandardEncoding)
                    this["Encoding"] = new PdfName(value.ToString());
            }
        }
        public FontEncoding FontEncoding
        {
            get { return this["Encoding"] as FontEncoding; }
            set { this["Encoding"] = value; }
        }
        #endregion
    }
    
    #region MMType1Font
    class MMType1Font : Type1Font
    {
        /// <summary>
        /// Spaces in the name become underscores, so "A B C" becomes "A_B_C", and a null name
        /// throws.
        /// </summary>
        public MMType1Font(string PostScriptName) : base("MMType1", PostScriptName.Replace(' ', '_')) { }
    }
    #endregion
}
