/*
 * Adds the standard security handler entries to an encryption dictionary: revision, owner and user
 * check strings, permission flags and the metadata encryption flag. Integer entries read as 0 when
 * absent, strings read as empty, and EncryptMetadata reads as true.
 */
namespace RTE.Converters.Pdf {
    internal class PdfStandardEncryption : PdfEncryption {
        /// <summary>
        /// Backed by the R key.
        /// </summary>
        public int Revision { // required
            get {
                PdfInteger reversion = this["R"] as PdfInteger;
                if(reversion != null)
                    return reversion.Value;
                else
                    return 0;
            }
            set {
                this["R"] = new PdfInteger(value);
            }
        }

        /// <summary>
        /// Backed by the O key. The value is handled as a PdfString, so callers must supply it
        /// already in its final form.
        /// </summary>
        public string Ownercheck { // required
            get {
                PdfString owner = this["O"] as PdfString;
                if(owner != null)
                    return owner.Value;
                else
                    return string.Empty;
            }
            set {
                this["O"] = new PdfString(value);
            }
        }

        /// <summary>
        /// Backed by the U key, and it follows the same rules as Ownercheck.
        /// </summary>
        public string Usercheck { // required
            get {
                PdfString user = this["U"] as PdfString;
                if(user != null)
                    return user.Value;
                else
                    return string.Empty;
            }
            set {
                this["U"] = new PdfString(value);
            }
        }

        /// <summary>
        /// Backed by the P key. An absent entry reads as 0, which means no permission bits are set.
        /// </summary>
        public int Permissions { // required
            get {
                PdfInteger perms = this["P"] as PdfInteger;
                if(perms != null)
                    return perms.Value;
                else
                    return 0;
            }
            set {
                this["P"] = new PdfInteger(value);
            }
        }

        /// <summary>
        /// An absent entry reads as true, so metadata counts as encrypted unless the entry is
        /// explicitly set to false.
        /// </summary>
        public bool EncryptMetadata {
            get {
                PdfBoolean meta = this["EncryptMetadata"] as PdfBoolean;
                if(meta != null)
                    return meta.Value;
                else
                    return true;
            }
            set {
                this["EncryptMetadata"] = new PdfBoolean(value);
            } // -pdf 1.5
        }
    }
}
