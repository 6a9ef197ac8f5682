/*
 * Records a PDF text object as a sequence of content-stream operations, with each method appending
 * one operation in call order. Its TextState is bound to this object, so text-state settings go
 * into the same list and interleave with text operations in the order they are made. Callers
 * bracket the work with Begin and End, which emit BT and ET.
 */
using System.Text;

namespace RTE.Converters.Pdf
{
    class PdfText : GraphicObject
    {
        public TextState TextState;

        public PdfText()
        {
            this.TextState = new TextState(this);
            // Without an explicit encoding, strings are encoded as ASCII, so characters outside it
            // need the Encoding constructor or the two-argument ShowText.
            this.TextEncoding = Encoding.ASCII;
        }

        public PdfText(Encoding encoding)
        {
            this.TextState = new TextState(this);
            this.TextEncoding = encoding;
        }

        public Encoding TextEncoding;

        #region PdfText members
        public TMatrix TextMatrix
        {
            set { Add(new Operation("Tm", value)); }
        }
        public void Begin()
        {
            Add(new Operation("BT"));
        }
        public void End()
        {
            Add(new Operation("ET"));
        }
        public void StartNewLine()
        {
            Add(new Operation("T*"));
        }
        public void StartNewLine(double tx, double ty)
        {
            Add(new Operation("Td", new Point(tx, ty)));
        }
        public void StartNewLineAddSetLineHeight(double tx, double ty)
        {
            Add(new Operation("TD", new Point(tx, ty)));
        }
        public void ShowText(string text)
        {
            // Null or empty text emits nothing, whereas StartNewLineAddShowText always emits its
            // operation.
            if (text != null && text.Length > 0)
                Add(new Operation("Tj", new PdfTextString(TextEncoding, text)));
        }
        public void ShowText(string text, Encoding encoding)
        {
            if (text != null && text.Length > 0)
                Add(new Operation("Tj", new PdfTextString(encoding, text)));
        }
        public void StartNewLineAddShowText(string text)
        {
            Add(new Operation("'", new PdfTextString(TextEncoding, text)));
        }
        /// <summary>
        /// aw and ac are written into the operation ahead of the text.
        /// </summary>
        public void StartNewLineAddShowText(string text, double aw, double ac)
        {
            // Turning brackets off writes aw, ac and the string as three separate operands, as the
            // " operator expects, rather than as one array.
            PdfArray operands = new PdfArray();
            operands.writebrackets = false;
            operands.Add(new PdfReal(aw));
            operands.Add(new PdfReal(ac));
            operands.Add(new PdfTextString(TextEncoding, text));
            Add(new Operation("\"", operands));
        }
        /// <summary>
        /// The TJ array is passed through exactly as the caller built it.
        /// </summary>
        public void ShowText(PdfArray texts)
        {
            Add(new Operation("TJ", texts));
        }
        #endregion

        #region graphics state members
        public PdfColor StrokeColor
        {
            set { Add(new Operation(value.Operator(true), value.Components)); }
        }
        public PdfColor NonStrokeColor
        {
            set { Add(new Operation(value.Operator(false), value.Components)); }
        }
        public void SetColor(PdfColor color, bool forStroke)
        {
            Add(new Operation(color.Operator(forStroke), color.Components));
        }
        #endregion
    }
}
