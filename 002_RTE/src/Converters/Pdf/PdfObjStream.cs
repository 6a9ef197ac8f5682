/*
 * Models an object stream dictionary, passing ObjStm to its base. It exposes the N and First
 * entries as integers that default to 0, and Extends as a stream reference that reads as null when
 * absent.
 */
namespace RTE.Converters.Pdf {
    internal class PdfObjStream : PdfStream {
        public PdfObjStream() : base("ObjStm") { }

        /// <summary>
        /// Backed by the N key.
        /// </summary>
        public int ObjectCount {
            get {
                PdfInteger count = this["N"] as PdfInteger;
                if(count != null)
                    return count.Value;
                else
                    return 0;
            }
            set {
                this["N"] = new PdfInteger(value);
            }
        }

        public int First {
            get {
                PdfInteger first = this["First"] as PdfInteger;
                if(first != null)
                    return first.Value;
                else
                    return 0;
            }
            set {
                this["First"] = new PdfInteger(value);
            }
        }

        /// <summary>
        /// An entry that is not a PdfStream reads as null.
        /// </summary>
        public PdfStream Extends {
            get { return this["Extends"] as PdfStream; }
            set { this["Extends"] = value; }
        }
    }
}
