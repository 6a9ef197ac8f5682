/*
 * Models a usage application dictionary: an event name plus OCGs and Category arrays. Both arrays
 * are created empty and stored on first read.
 */
namespace RTE.Converters.Pdf {
    using System;

    internal class UsageApplication : PdfDictionary {
        /// <summary>
        /// The stored name must match a UsageEvent member, or Enum.Parse throws ArgumentException.
        /// An absent entry reads as Export.
        /// </summary>
        public UsageEvent Event {
            get {
                PdfName eventname = this["Event"] as PdfName;
                if(eventname != null)
                    return (UsageEvent)Enum.Parse(typeof(UsageEvent), eventname.Name);
                else
                    return UsageEvent.Export;
            }
            set {
                this["Event"] = new PdfName(value.ToString());
            }
        }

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

        /// <summary>
        /// As with OCGs, any non-array value under Category is replaced by a new, empty array on
        /// read.
        /// </summary>
        public PdfArray Category {
            get {
                PdfArray cats = this["Category"] as PdfArray;
                if(cats == null) {
                    cats = new PdfArray();
                    this["Category"] = cats;
                }
                return cats;
            }
            set {
                this["Category"] = value;
            }
        }
    }
}
