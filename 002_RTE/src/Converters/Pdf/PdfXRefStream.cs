/*
 * Models a cross-reference stream, passing XRef to its base. It carries the same Root, Size, ID,
 * Encrypt, Prev and Info entries as the trailer, plus the Index and W arrays. Size and Prev read
 * as 0 when absent, and object entries read as null.
 */
namespace RTE.Converters.Pdf {
    using System;

    public class PdfXRefStream : PdfStream {
        public PdfXRefStream() : base("XRef") { }

        public PdfCatalog Root {
            get { return this["Root"] as PdfCatalog; }
            set { this["Root"] = value; }
        }

        public int Size {
            get {
                PdfInteger size = this["Size"] as PdfInteger;
                if(size != null)
                    return size.Value;
                else
                    return 0;
            }
            set {
                this["Size"] = new PdfInteger(value);
            }
        }

        public FileIdentifier FileID {
            get { return this["ID"] as FileIdentifier; }
            set { this["ID"] = value; }
        }

        /// <summary>
        /// Typed as a plain PdfDictionary, unlike PdfTrailer.Encrypt, so any dictionary stored
        /// under this key reads back.
        /// </summary>
        public PdfDictionary Encrypt {
            get { return this["Encrypt"] as PdfDictionary; }
            set { this["Encrypt"] = value; }
        }

        public int PreviousXref {
            get {
                PdfInteger prev = this["Prev"] as PdfInteger;
                if(prev != null)
                    return prev.Value;
                else
                    return 0;
            }
            set {
                this["Prev"] = new PdfInteger(value);
            }
        }

        public PdfDocumentInfo DocumentInfo {
            get { return this["Info"] as PdfDocumentInfo; }
            set { this["Info"] = value; }
        }

        /// <summary>
        /// Returns null when absent, with nothing created on read.
        /// </summary>
        public PdfArray Index {
            get { return this["Index"] as PdfArray; }
            set { this["Index"] = value; }
        }

        /// <summary>
        /// Backed by the W key and returned as stored, with nothing created on read.
        /// </summary>
        public PdfArray FieldWidths {
            get { return this["W"] as PdfArray; }
            set { this["W"] = value; }
        }
    }
}
