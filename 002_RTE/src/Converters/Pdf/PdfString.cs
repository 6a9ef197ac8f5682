/*
 * Stores PDF string content as bytes and writes it as a parenthesized literal string, escaping
 * backslashes, carriage returns and unmatched parentheses. Text that fits in ASCII is stored as
 * ASCII bytes; other text is stored as UTF-16BE with a byte-order mark. PdfReal wraps a double,
 * writes it rounded, and ConvertValue builds one from a PdfReal or PdfInteger.
 */
using System;using System.Web;
using System.Text;
using System.Collections;

namespace RTE.Converters.Pdf {
    public class PdfString : PdfObject {
        protected Encoding encoding;
        protected string text;
        protected Byte[] data;
        /// <summary>
        /// Setting Data replaces the bytes without touching text, so a string built from bytes has
        /// a null Value.
        /// </summary>
        public Byte[] Data {
            get {
                return data;
            }
            set {
                data = value;
            }
        }

        public string Value {
            get {
                return text;
            }
        }

        public virtual string Text {
            get {
                return text;
            }
            set {
                text = value;

                var bytes = new ArrayList();
                if (CodeLib.TextEncoding.FitsInASCIIEncoding(text)) {
                    encoding = Encoding.ASCII;
                }
                else {
                    encoding = Encoding.BigEndianUnicode;
                    // The FE FF byte-order mark identifies the string to PDF readers as UTF-16BE;
                    // ASCII strings get no prefix.
                    bytes.AddRange(encoding.GetPreamble());
                }
                bytes.AddRange(encoding.GetBytes(text));

                Byte[] content = new Byte[bytes.Count];
                for (int i = 0; i < bytes.Count; i++) {
                    content[i] = (Byte)bytes[i];
                }
                data = content;
            }
        }

        protected PdfString() { }
        public PdfString(string text) {
            this.Text = text;
            this.needStartSeparator = false; // special behaviour inside arrays
        }

        public PdfString(Byte[] data) {
            Data = data;
            this.needStartSeparator = false; // special behaviour inside arrays
        }

        /// <summary>
        /// Collects every position that needs a preceding backslash, then inserts the backslashes
        /// in one pass. Balanced parentheses are left alone, since a literal string may contain
        /// them unescaped. The caller's array is changed in place, because each CR byte is
        /// overwritten with 'r' so it comes out as \r.
        /// </summary>
        public static Byte[] HandleEscapeSequences(Byte[] bytes) { // bytes -> maybe EOLs, unbalanced brackets, backslashes 
            var indices = new ArrayList();
            var bracketIndices = new Stack();
            for (var i = 0; i < bytes.Length; i++) {
                switch (bytes[i]) {
                    case 92: // backslash
                        indices.Add(i);
                        break;
                    case 13: // carriage return
                        indices.Add(i);
                        bytes[i] = (Byte)'r';
                        break;
                    case 40: // left parenthesis
                        bracketIndices.Push(i);
                        break;
                    case 41: // right parenthesis
                        if (bracketIndices.Count > 0)
                            bracketIndices.Pop();
                        else
                            indices.Add(i);
                        break;
                }
            }
            // Opening parentheses still on the stack never found a match, so they are escaped as
            // well.
            if (bracketIndices.Count > 0)
                indices.AddRange(bracketIndices.ToArray());

            if (indices.Count > 0) {
                indices.Sort();
                var bytesList = new ArrayList(bytes.Length + indices.Count);
                bytesList.AddRange(bytes);
                for (var i = 0; i < indices.Count; i++) {
                    // Each earlier insertion shifts later bytes right by one, so the sorted index
                    // is offset by i; indices 2 and 5 become insert positions 2 and 6.
                    var j = (int)indices[i] + i;
                    bytesList.Insert(j, (Byte)92);
                }
                var bytesArr = new Byte[bytesList.Count];
                for (var i = 0; i < bytesList.Count; i++) {
                    bytesArr[i] = (Byte)bytesList[i];
                }
                return bytesArr;
            } else return bytes;
        }

        public override void Output(PdfWriter writer) {
            writer.Write("(");
            var bytes = HandleEscapeSequences(Data);
            writer.Write(bytes);
            writer.Write(")");
        }
    }

    class PdfReal : PdfObject {
        public double Value;

        public PdfReal(double value) {
            Value = value; 
        }

        public override string ToString() {
            return Value.ToString();
        }

        public override void Output(PdfWriter writer) {
            // The invariant culture keeps '.' as the decimal separator in any locale; for example,
            // 1.234567 is written as 1.2346.
            writer.Write(Math.Round(Value, 4).ToString(System.Globalization.CultureInfo.InvariantCulture));
        }

        /// <summary>
        /// Always returns a new PdfReal, widening an integer value to double, and throws for any
        /// other object type.
        /// </summary>
        public static PdfReal ConvertValue(PdfObject pdfobj) {
            if (pdfobj is PdfReal) {
                return new PdfReal(((PdfReal)pdfobj).Value);
            } else if (pdfobj is PdfInteger) {
                return new PdfReal(((PdfInteger)pdfobj).Value);
            } else {
                throw new Exception("Not a numeric object.");
            }
        }
    }
}
