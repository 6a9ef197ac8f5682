/*
 * Encoding dictionary that names a base Latin encoding plus an optional Differences array of
 * changes to it.
 */
using System;

namespace RTE.Converters.Pdf
{
    class FontEncoding : PdfDictionary
    {
        public FontEncoding() : base("Encoding") { }

        #region FontEncoding members
        public LatinCharacterEncoding BaseEncoding
        {
            get
            {
                PdfName value = this["BaseEncoding"] as PdfName;
                // A missing BaseEncoding reads as StandardEncoding. A name that is not a
                // LatinCharacterEncoding member makes Enum.Parse throw.
                if (value != null)
                    return (LatinCharacterEncoding)Enum.Parse(typeof(LatinCharacterEncoding), value.Name);
                else
                    return LatinCharacterEncoding.StandardEncoding;
            }
            set { this["BaseEncoding"] = new PdfName(value.ToString()); }
        }
        public PdfArray Differences
        {
            get { return this["Differences"] as PdfArray; }
            set { this["Differences"] = value; }
        }
        #endregion
    }
}
