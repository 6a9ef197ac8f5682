/*
 * Models an optional content group dictionary, passing OCG to its base and mapping the Name,
 * Intent and Usage entries to typed properties. The string getters return an empty string when
 * their entry is missing or has another type.
 */
namespace RTE.Converters.Pdf {
    internal class OptionalContentGroup : OptionaContent {
        public OptionalContentGroup() : base("OCG") { }

        public string Name {
            get {
                PdfString name = this["Name"] as PdfString;
                if(name != null)
                    return name.Value;
                else
                    return string.Empty;
            }
            set {
                this["Name"] = new PdfString(value);
            }
        }

        public string Intent {
            get {
                PdfName intent = this["Intent"] as PdfName;
                if(intent != null)
                    return intent.Value;
                else
                    return string.Empty;
            } set {
                this["Intent"] = new PdfName(value);
            }
        }

        /// <summary>
        /// Shares the Intent key with the Intent property, so setting either one overwrites the
        /// other, and this getter returns null while that key holds a single name.
        /// </summary>
        public PdfArray Intents {
            get { return this["Intent"] as PdfArray; }
            set { this["Intent"] = value; }
        }

        public OptionalContentUsage Usage {
            get { return this["Usage"] as OptionalContentUsage; }
            set { this["Usage"] = value; }
        }
    }
}
