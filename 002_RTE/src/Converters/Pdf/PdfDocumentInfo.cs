/*
 * Models the document information dictionary as typed properties for its text fields, its two
 * dates and its trapping flag. The text getters return an empty string when an entry is missing or
 * is not a PdfString. The date getters return DateTime.MinValue in the same case. Each setter
 * wraps the value in a new PDF object and replaces the entry.
 */
namespace RTE.Converters.Pdf {
    using System;

    public class PdfDocumentInfo : PdfDictionary {
        /// <summary>
        /// The setter always stores a PdfString, so assigning null passes null to the PdfString
        /// constructor rather than removing the entry.
        /// </summary>
        public string Title {
            get {
                PdfString title = this["Title"] as PdfString;
                if(title != null)
                    return title.Value;
                else
                    return string.Empty;
            }
            set {
                this["Title"] = new PdfString(value);
            }
        }

        public string Author {
            get {
                PdfString author = this["Author"] as PdfString;
                if(author != null)
                    return author.Value;
                else
                    return string.Empty;
            }
            set {
                this["Author"] = new PdfString(value);
            }
        }

        public string Subject {
            get {
                PdfString subject = this["Subject"] as PdfString;
                if(subject != null)
                    return subject.Value;
                else
                    return string.Empty;
            }
            set {
                this["Subject"] = new PdfString(value);
            }
        }

        public string Keywords {
            get {
                PdfString keywords = this["Keywords"] as PdfString;
                if(keywords != null)
                    return keywords.Value;
                else
                    return string.Empty;
            }
            set {
                this["Keywords"] = new PdfString(value);
            }
        }

        /// <summary>
        /// Creator and Producer follow the same pattern as Title.
        /// </summary>
        public string Creator {
            get {
                PdfString creator = this["Creator"] as PdfString;
                if(creator != null)
                    return creator.Value;
                else
                    return string.Empty;
            }
            set {
                this["Creator"] = new PdfString(value);
            }
        }

        public string Producer {
            get {
                PdfString producer = this["Producer"] as PdfString;
                if(producer != null)
                    return producer.Value;
                else
                    return string.Empty;
            }
            set {
                this["Producer"] = new PdfString(value);
            }
        }

        /// <summary>
        /// Callers can test for DateTime.MinValue to find a document that has no creation date.
        /// </summary>
        public DateTime CreationDate {
            get {
                PdfDateTime created = this["CreationDate"] as PdfDateTime;
                if(created != null)
                    return created.Value;
                else
                    return DateTime.MinValue;
            }
            set {
                this["CreationDate"] = new PdfDateTime(value);
            }
        }

        /// <summary>
        /// Stored under the ModDate key, so the property name and the key differ.
        /// </summary>
        public DateTime ModifiedDate {
            get {
                PdfDateTime modified = this["ModDate"] as PdfDateTime;
                if(modified != null)
                    return modified.Value;
                else
                    return DateTime.MinValue;
            }
            set {
                this["ModDate"] = new PdfDateTime(value);
            }
        }

        /// <summary>
        /// The stored name must match a HasValue member, or Enum.Parse throws ArgumentException. An
        /// absent entry reads as HasValue.False, and the setter writes value.ToString() as the
        /// name.
        /// </summary>
        public HasValue Trapped {
            get {
                PdfName trapped = this["Trapped"] as PdfName;
                if(trapped != null)
                    return (HasValue)Enum.Parse(typeof(HasValue), trapped.Name);
                else
                    return HasValue.False;
            }
            set {
                this["Trapped"] = new PdfName(value.ToString());
            }
        }
    }
}
