/*
 * Models an embedded CMap stream with typed accessors for its CMapName, CIDSystemInfo, WMode and
 * UseCMap entries. Getters return a default or null when an entry is missing or has another type.
 */
namespace RTE.Converters.Pdf
{
    public class CMapStream : PdfStream
    {
        public CMapStream() : base("Cmap") { }

        #region CMapStream members
        public string CMapName
        {
            get
            {
                PdfName value = this["CMapName"] as PdfName;
                if (value != null)
                    return value.Name;
                else
                    return string.Empty;
            }
            set { this["CMapName"] = new PdfName(value); }
        }
        public CIDSystemInfo CIDSystemInfo
        {
            get { return this["CIDSystemInfo"] as CIDSystemInfo; }
            set { this["CIDSystemInfo"] = value; }
        }
        /// <summary>
        /// Maps to the WMode key, and a missing entry reads as 0, which PDF treats as horizontal
        /// writing.
        /// </summary>
        public int WritingMode
        {
            get
            {
                PdfInteger value = this["WMode"] as PdfInteger;
                if (value != null)
                    return value.Value;
                else
                    return 0;
            }
            set { this["WMode"] = new PdfInteger(value); }
        }
        /// <summary>
        /// UseCMap and UseCMapStream share one key, so setting either replaces the other, and the
        /// getter of the other kind then returns null.
        /// </summary>
        public PdfName UseCMap
        {
            get { return this["UseCMap"] as PdfName; }
            set { this["UseCMap"] = value; }
        }
        public PdfStream UseCMapStream
        {
            get { return this["UseCMap"] as PdfStream; }
            set { this["UseCMap"] = value; }
        }
        #endregion
    }
}
