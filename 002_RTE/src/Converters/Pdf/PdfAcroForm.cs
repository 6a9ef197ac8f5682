using System;
using System.ComponentModel;
using System.IO;

namespace RTE.Converters.Pdf
{
    /// <summary>
    /// Class that represents an optional acroform dictionary. The acroform dictionary 
    /// defines global settings that apply to any form fields on a PDF document page that has a field attached to it.
    /// </summary>
    public class PdfAcroForm : PdfDictionary
    {
        #region Properties
        /// <summary>
        /// Retrieves or sets an array of references to the document’s root fields.
        /// This field must be present in Form objects if and only if the document includes Form fields. For further details, see Section 8.3, “Form Fields.”
        /// </summary>
        /// <remarks> Optional;</remarks>
        public PdfArray Fields
        {
            // An absent Fields entry gives null.
            get { return this["Fields"] as PdfArray; }
            set { this["Fields"] = value; }
        }
        /// <summary>
        /// Retrieves or sets a flag specifying whether to construct appearance streams and appearance dictionaries for all field widget annotations in the document.
        /// </summary>
        /// <remarks>
        /// Optional but strongly recommended;
        /// </remarks>
        public bool NeedAppearances
        {
            // Returns false when the entry is absent.
            get
            {
                PdfBoolean value = this["NeedAppearances"] as PdfBoolean;
                if (value != null) return value.Value;
                return default(bool);
            }
            set { this["NeedAppearances"] = new PdfBoolean(value); }
        }
        /// <summary>
        /// Retrieves or sets a set of flags specifying various document-level characteristics related to signature fields
        /// Bit 1 If set, the document contains at least one signature field.
        /// This flag allows viewer applications to enhance their user interface.
        /// Examples:
        ///        * Document does not contain signature
        ///        * Signatures were removed from a signed document
        ///        * All signed fields are visible in the viewer
        /// Bit 2 If set, the document contains signatures that may be invalidated if the file is saved (written) in a way that alters its previous contents,
        /// as opposed to an incremental update. Readers that support saving documents with signatures should prompt the signer to override or approve such a save.
        /// Examples:       
        ///     * Aggregation with new bits
        /// </summary>
        /// <remarks>
        /// Optional but strongly recommended; default value: 0
        /// </remarks>
        public int SigFlags
        {
            // A set value replaces all flag bits. To add a flag, combine it with the current
            // value: for example, 1 | 2 = 3 marks both bits.
            get
            {
                PdfInteger value = this["SigFlags"] as PdfInteger;
                if (value != null) return value.Value;
                return default(int);
            }
            set { this["SigFlags"] = new PdfInteger(value); }
        }
        /// <summary>
        /// Retrieves or sets an array of indirect references to field dictionaries with calculation actions, defining the calculation order in which their values will be recalculated when the value of any field changes.
        /// </summary>
        /// <remarks>
        /// Required if any fields in the document have additional-actions dictionaries containing a C entry.
        /// </remarks>
        public PdfArray CO
        {
            get { return this["CO"] as PdfArray; }
            set { this["CO"] = value; }
        }
        /// <summary>
        /// Retrieves or sets a resource dictionary containing default resources (such as fonts, patterns, and color spaces) to be used by form field appearance streams.
        /// An appearance stream may override this default resource dictionary with its own resource dictionary. At a minimum, if any form field in the document is a text field or needs appearance streams to be generated for any other reason, then the DR dictionary must include an entry for at least a default font.
        /// </summary>
        /// <remarks>
        /// Optional; inheritable
        /// </remarks>
        public PdfResource Resource
        {
            get { return this["DR"] as PdfResource; }
            set { this["DR"] = value; }
        }
        /// <summary>
        /// Retrieves or sets a string consisting of a sequence of valid content stream operators defining a graphics state and at least one text-showing operator, providing default appearance parameters for any form fields that have text appearance streams containing no DA entry of their own.
        /// For further information
        /// see "Default Appearance Strings" on page 603 and "Appearance Streams" on page 610.
        /// </summary>
        /// <remarks>
        /// Required if any form field in the document has a text appearance stream containing no DA entry. DA is inheritable; if any shareable field attribute other than V and T is present, DA must be present at each shared-state node. See "Types of Fields" on page 536.
        /// </remarks>
        public string DA
        {
            // Returns the raw string value, or empty when absent.
            get
            {
                PdfString value = this["DA"] as PdfString;
                if (value != null) return value.Value;
                return string.Empty;
            }
            set { this["DA"] = new PdfString(value); }
        }
        /// <summary>
        /// Retrieves or sets a code specifying the form of quadding (justification) used to display text in form fields: 0 - Left-justified, 1 - Centered, 2 - Right-justified
        /// The default shall be 0.
        /// </summary>
        public int Q
        {
            // Values outside 0 to 2 are stored unchecked.
            get
            {
                PdfInteger value = this["Q"] as PdfInteger;
                if (value != null) return value.Value;
                return default(int);
            }
            set { this["Q"] = new PdfInteger(value); }
        }
        /// <summary>
        /// Stream
        /// Retrieves or sets a value that define an XML document conforming to the XML Forms Architecture Data
        /// Description (XFA-Data) specification
        /// </summary>
        public PdfStream XfaStream
        {
            // XfaStream and XfaArray share the "XFA" key, so setting one replaces the other.
            get { return this["XFA"] as PdfStream; }
            set { this["XFA"] = value; }
        }
        /// <summary>
        /// Array
        /// Retrieves or sets a value that define an XML document conforming to the XML Forms Architecture Data
        /// Description (XFA-Data) specification
        /// </summary>
        public PdfArray XfaArray
        {
            get { return this["XFA"] as PdfArray; }
            set { this["XFA"] = value; }
        }
        #endregion
    }
}
