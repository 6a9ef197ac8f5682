/*
 * Maps the entries of an optional content usage dictionary to typed properties, each one backed by
 * the key of the same name. The getters use an as-cast, so an absent entry, or one of another
 * type, reads as null. Nothing is created on read, unlike the lazily filled arrays in
 * OptionalContentProperties.
 */
namespace RTE.Converters.Pdf {
    internal class OptionalContentUsage : PdfDictionary {
        public PdfDictionary CreatorInfo {
            get { return this["CreatorInfo"] as PdfDictionary; }
            set { this["CreatorInfo"] = value; }
        }

        public PdfDictionary Language {
            get { return this["Language"] as PdfDictionary; }
            set { this["Language"] = value; }
        }

        /// <summary>
        /// Export, Print and View are typed as their specific state classes, so a plain
        /// PdfDictionary stored under one of these keys reads back as null.
        /// </summary>
        public ExportState Export {
            get { return this["Export"] as ExportState; }
            set { this["Export"] = value; }
        }

        public PdfDictionary Zoom {
            get { return this["Zoom"] as PdfDictionary; }
            set { this["Zoom"] = value; }
        }

        public PrintState Print {
            get { return this["Print"] as PrintState; }
            set { this["Print"] = value; }
        }

        public ViewState View {
            get { return this["View"] as ViewState; }
            set { this["View"] = value; }
        }

        public PdfDictionary User {
            get { return this["User"] as PdfDictionary; }
            set { this["User"] = value; }
        }

        public PdfDictionary PageElement {
            get { return this["PageElement"] as PdfDictionary; }
            set { this["PageElement"] = value; }
        }
    }
}
