/*
 * Describes an encryption dictionary through typed properties for its filter names, algorithm
 * version, key length and the crypt filter entries. Name-valued entries read back as an empty
 * string when they are absent. Integer entries fall back to a fixed default. PdfStandardEncryption
 * builds on this class and adds its own entries.
 */
namespace RTE.Converters.Pdf {
    using System;

    public class PdfEncryption : PdfDictionary {
        /// <summary>
        /// Filter and SubFilter are stored as PdfName values, not strings.
        /// </summary>
        public string Filter {
            get {
                PdfName filter = this["Filter"] as PdfName;
                if(filter != null)
                    return filter.Value;
                else
                    return string.Empty;
            }
            set {
                this["Filter"] = new PdfName(value);
            }
        }

        public string SubFilter {
            get {
                PdfName subfilter = this["SubFilter"] as PdfName;
                if(subfilter != null)
                    return subfilter.Value;
                else
                    return string.Empty;
            }
            set {
                this["SubFilter"] = new PdfName(value);
            }
        }

        /// <summary>
        /// Backed by the V key, and an absent entry reads as 0.
        /// </summary>
        public int Version {
            get {
                PdfInteger version = this["V"] as PdfInteger;
                if(version != null)
                    return version.Value;
                else
                    return 0;
            }
            set {
                this["V"] = new PdfInteger(value);
            }
        }

        /// <summary>
        /// Backed by the Length key. When the entry is missing or is not a PdfInteger, the getter
        /// reports 40.
        /// </summary>
        public int KeyLength {
            get {
                PdfInteger length = this["Length"] as PdfInteger;
                if(length != null)
                    return length.Value;
                else
                    return 40;
            }
            set {
                this["Length"] = new PdfInteger(value);
            }
        }

        public PdfDictionary CryptFilters { // optional; PDF 1.5; only if V is 4 (-pdf 1.5)
            get { return this["CF"] as PdfDictionary; }
            set { this["CF"] = value; }
        }

        public string StreamFilter { // optional; only if V is 4 (-pdf 1.5)
            get {
                // An absent StmF entry reads as empty, in the same way as StrF and EFF below.
                PdfName stmf = this["StmF"] as PdfName;
                if(stmf != null)
                    return stmf.Value;
                return string.Empty;
            }
            set {
                this["StmF"] = new PdfName(value);
            }
        }

        public string StringFilter { // optional; only if V is 4 (-pdf 1.5)
            get {
                PdfName strf = this["StrF"] as PdfName;
                if(strf != null)
                    return strf.Value;
                return string.Empty;
            }
            set {
                this["StrF"] = new PdfName(value);
            }
        }

        public string EmbeddedFileFilter { // optional; only if V is 4 (-pdf 1.6)
            get {
                PdfName eff = this["EFF"] as PdfName;
                if(eff != null)
                    return eff.Value;
                return string.Empty;
            }
            set {
                this["EFF"] = new PdfName(value);
            }
        }
    }
}
