/*
 * Represents the document catalog, the root dictionary that links to the page tree, outlines,
 * forms, metadata, actions and optional content. Most properties pass object entries straight
 * through as-casts, so a missing or differently typed entry reads as null. Version, PageLayout and
 * PageMode are stored as names. The two enum properties turn the name into an enum value with
 * Enum.Parse and convert it back with ToString. OCProperties is the one property that creates its
 * value on first read.
 */
namespace RTE.Converters.Pdf {
    using System;

    public class PdfCatalog : PdfDictionary {
        /// <summary>
        /// The base constructor receives Catalog as the dictionary's type name.
        /// </summary>
        public PdfCatalog() : base("Catalog") { }

        public PdfPageTree Pages {
            get { return this["Pages"] as PdfPageTree; }
            set { this["Pages"] = value; }
        }

        /// <summary>
        /// The version is stored as a PdfName, not a string, and an absent entry reads as empty.
        /// </summary>
        public string Version {
            get {
                PdfName version = this["Version"] as PdfName;
                if(version != null)
                    return version.Value;
                else
                    return string.Empty;
            } set {
                this["Version"] = new PdfName(value);
            }
        }

        /// <summary>
        /// The stored name must match a PageLayout member exactly, because Enum.Parse throws
        /// ArgumentException for an unknown name. For example, setting PageLayout.OneColumn stores
        /// a name made from "OneColumn", which parses back to the same member. An absent entry
        /// reads as OneColumn.
        /// </summary>
        public PageLayout PageLayout {
            get {
                PdfName layout = this["PageLayout"] as PdfName;
                if(layout != null)
                    return (PageLayout)Enum.Parse(typeof(PageLayout), layout.Name);
                else
                    return PageLayout.OneColumn;
            }
            set {
                this["PageLayout"] = new PdfName(value.ToString());
            }
        }

        /// <summary>
        /// Works the same way as PageLayout, but an absent entry reads as FullScreen.
        /// </summary>
        public PageMode PageMode {
            get {
                PdfName mode = this["PageMode"] as PdfName;
                if(mode != null)
                    return (PageMode)Enum.Parse(typeof(PageMode), mode.Name);
                else
                    return PageMode.FullScreen;
            }
            set {
                this["PageMode"] = new PdfName(value.ToString());
            }
        }

        public PdfOutline Outlines {
            get { return this["Outlines"] as PdfOutline; }
            set { this["Outlines"] = value; }
        }

        public ViewerPreferences ViewerPreferences {
            get { return this["ViewerPreferences"] as ViewerPreferences; }
            set { this["ViewerPreferences"] = value; }
        }

        public PdfPageLabels PageLabels {
            get { return this["PageLabels"] as PdfPageLabels; }
            set { this["PageLabels"] = value; }
        }

        public PdfAcroForm AcroForm {
            get { return this["AcroForm"] as PdfAcroForm; }
            set { this["AcroForm"] = value; }
        }

        public MetadataStream Metadata {
            get { return this["Metadata"] as MetadataStream; }
            set { this["Metadata"] = value; }
        }

        public PdfDictionary Names {
            get { return this["Names"] as PdfDictionary; }
            set { this["Names"] = value; }
        }

        public PdfDictionary Dests {
            get { return this["Dests"] as PdfDictionary; }
            set { this["Dests"] = value; }
        }

        public PdfArray Threads {
            get { return this["Threads"] as PdfArray; }
            set { this["Threads"] = value; }
        }

        public PdfAction OpenAction {
            get { return this["OpenAction"] as PdfAction; }
            set { this["OpenAction"] = value; }
        }

        /// <summary>
        /// Backed by the AA key, not a key named after the property.
        /// </summary>
        public PdfDictionary AdditionalActions {
            get { return this["AA"] as PdfDictionary; }
            set { this["AA"] = value; }
        }

        public PdfDictionary URI {
            get { return this["URI"] as PdfDictionary; }
            set { this["URI"] = value; }
        }

        /// <summary>
        /// A missing or non-matching entry is replaced by a new, empty OptionalContentProperties.
        /// Callers can therefore add groups without a null check, and any read adds the entry to
        /// the catalog.
        /// </summary>
        public OptionalContentProperties OCProperties {
            get {
                OptionalContentProperties ocProp = this["OCProperties"] as OptionalContentProperties;
                if(ocProp == null) {
                    ocProp = new OptionalContentProperties();
                    this["OCProperties"] = ocProp;
                }
                return ocProp;
            } set {
                this["OCProperties"] = value;
            }
        }

        /// <summary>
        /// Backed by the Perms key.
        /// </summary>
        public PdfDictionary Permissions {
            get { return this["Perms"] as PdfDictionary; }
            set { this["Perms"] = value; }
        }

        public PdfDictionary Legal {
            get { return this["Legal"] as PdfDictionary; }
            set { this["Legal"] = value; }
        }
    }
}
