/*
 * Holds the document-level optional content dictionary: the OCGs and Configs arrays and the
 * default configuration stored under D. When an entry is missing or has another type, the getter
 * creates an empty value, stores it and returns it. Reading a property therefore also adds that
 * entry to the dictionary.
 */
namespace RTE.Converters.Pdf {
    public class OptionalContentProperties : PdfDictionary {
        public PdfArray OCGs {
            get {
                PdfArray ocgs = this["OCGs"] as PdfArray;
                if(ocgs == null) {
                    ocgs = new PdfArray();
                    this["OCGs"] = ocgs;
                }
                return ocgs;
            }
            set {
                this["OCGs"] = value;
            }
        }

        public PdfArray Configs {
            get {
                PdfArray configs = this["Configs"] as PdfArray;
                if(configs == null) {
                    configs = new PdfArray();
                    this["Configs"] = configs;
                }
                return configs;
            }
            set {
                this["Configs"] = value;
            }
        }

        public OptionalContentConfiguration DefaultConfig {
            get {
                // Any existing D value that is not an OptionalContentConfiguration is replaced by
                // a new, empty one on read.
                OptionalContentConfiguration config = this["D"] as OptionalContentConfiguration;
                if(config == null) {
                    config = new OptionalContentConfiguration();
                    this["D"] = config;
                }
                return config;
            } set {
                this["D"] = value;
            }
        }
    }
}
