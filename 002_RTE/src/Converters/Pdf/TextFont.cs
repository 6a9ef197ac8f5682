/*
 * Pairs a font resource name with a size and writes them as the two operands of a font-setting
 * operation.
 */
namespace RTE.Converters.Pdf
{
    class TextFont : PdfObject
    {
        #region private fields
        private PdfName FontID;
        private PdfInteger FontSize;
        #endregion

        #region constructors
        public TextFont(string fontid, int size)
        {
            FontID = new PdfName(fontid);
            FontSize = new PdfInteger(size);
        }
        public TextFont(PdfFont font, int size)
        {
            // Uses the ResourceKey the font holds at the moment this constructor runs.
            FontID = new PdfName(font.ResourceKey);
            FontSize = new PdfInteger(size);
        }
        #endregion

        #region methods
        public override void Output(PdfWriter writer)
        {
            FontID.Output(writer);
            writer.Write(" ");
            FontSize.Output(writer);
        }
        #endregion
    }
}
