/*
 * Wraps a decode-parameter dictionary in four integer properties: Predictor, Colors,
 * BitsPerComponent and Columns. Each getter reads its entry as a PdfInteger and falls back to a
 * fixed default when the entry is absent or holds another type. Each setter replaces the entry
 * with a new PdfInteger.
 */
namespace RTE.Converters.Pdf {
    internal class FlateDecodeParam : PdfDictionary {
        public int Predictor {
            get {
                // A missing or non-integer Predictor reads as 1, which the PDF standard treats as
                // no prediction.
                PdfInteger predictor = this["Predictor"] as PdfInteger;
                if(predictor != null)
                    return predictor.Value;
                else
                    return 1;
            }
            set {
                this["Predictor"] = new PdfInteger(value);
            }
        }

        public int Colors {
            get {
                PdfInteger colors = this["Colors"] as PdfInteger;
                if(colors != null)
                    return colors.Value;
                else
                    return 1;
            }
            set {
                this["Colors"] = new PdfInteger(value);
            }
        }

        public int BitsPerComponent {
            get {
                // This is the one property of the four whose fallback is 8 rather than 1.
                PdfInteger bits = this["BitsPerComponent"] as PdfInteger;
                if(bits != null)
                    return bits.Value;
                else
                    return 8;
            }
            set {
                this["BitsPerComponent"] = new PdfInteger(value);
            }
        }

        public int Columns {
            get {
                PdfInteger columns = this["Columns"] as PdfInteger;
                if(columns != null)
                    return columns.Value;
                else
                    return 1;
            }
            set {
                this["Columns"] = new PdfInteger(value);
            }
        }
    }
}
