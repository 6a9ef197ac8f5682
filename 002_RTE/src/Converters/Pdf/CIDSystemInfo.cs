/*
 * Wraps a PDF dictionary with typed accessors for the Registry, Ordering and Supplement entries
 * that name a CID character collection. Each getter falls back to an empty string or 0 when its
 * entry is absent or holds another type, and each setter stores a newly built PDF value.
 */
namespace RTE.Converters.Pdf
{
    public class CIDSystemInfo : PdfDictionary
    {
        #region constructors
        public CIDSystemInfo() : base() { }
        #endregion

        #region properties
        public string Registry
        {
            get
            {
                PdfString value = this["Registry"] as PdfString;
                if (value != null)
                    return value.Text;
                else
                    return string.Empty;
            }
            set { this["Registry"] = new PdfString(value); }
        }
        public string Ordering
        {
            get
            {
                PdfString value = this["Ordering"] as PdfString;
                if (value != null)
                    return value.Text;
                else
                    return string.Empty;
            }
            set { this["Ordering"] = new PdfString(value); }
        }
        public int Supplement
        {
            get
            {
                PdfInteger value = this["Supplement"] as PdfInteger;
                if (value != null)
                    return value.Value;
                else
                    return 0;
            }
            // Setting 0 stores an explicit entry, which differs from leaving the key out, though
            // the getter reads both as 0.
            set { this["Supplement"] = new PdfInteger(value); }
        }
        #endregion
    }
}
