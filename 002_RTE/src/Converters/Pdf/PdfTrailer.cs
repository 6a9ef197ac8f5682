/*
 * Models the trailer dictionary and writes the end of the file. Update copies the xref table's
 * entry count and byte offset into the trailer and creates a file ID when none exists. Output then
 * writes the trailer keyword, the dictionary, startxref, the offset and the end-of-file marker.
 * Update must run before Output, because XrefOffset stays 0 until then.
 */
namespace RTE.Converters.Pdf {
    using System.IO;

    public class PdfTrailer : PdfDictionary {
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

        public PdfEncryption Encrypt { // required for encypted documents
            get { return this["Encrypt"] as PdfEncryption; }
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

        public PdfDocumentInfo DocumentInfo { // optional
            get { return this["Info"] as PdfDocumentInfo; }
            set { this["Info"] = value; }
        }

        /// <summary>
        /// The byte offset of the xref section. It is a plain field and not a dictionary entry, so
        /// it is written after startxref and not inside the dictionary.
        /// </summary>
        public uint XrefOffset;

        /// <summary>
        /// Size is set from the xref's entry count. An existing FileID is kept, so an ID assigned
        /// earlier survives later updates.
        /// </summary>
        public void Update(PdfXref Xref) {
            Size = Xref.EntryCount;
            XrefOffset = Xref.Offset;
            if(FileID == null)
                FileID = FileIdentifier.Create();
        }

        public override void Output(PdfWriter writer) {
            writer.Write("trailer");
            // When ListDictionary is set, the dictionary follows the keyword with no extra line
            // breaks. Otherwise, line breaks surround it.
            if(PdfWriter.ListDictionary)
                base.Output(writer);
            else {
                writer.WriteLine();
                base.Output(writer);
                writer.WriteLine();
            }
            writer.WriteLine("startxref");
            writer.WriteLine(XrefOffset);
            writer.Write("%%EOF");
            writer.Flush();
        }
    }
}
