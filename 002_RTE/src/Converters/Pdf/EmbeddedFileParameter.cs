/*
 * Typed view over an embedded file's parameter dictionary, holding its Size, CreationDate, ModDate
 * and CheckSum entries. Missing or mistyped entries read as 0, DateTime.MinValue or null, so these
 * defaults cannot be told apart from stored values.
 */
using System;

namespace RTE.Converters.Pdf
{
    class EmbeddedFileParameter : PdfDictionary
    {
        #region properties
        public int Size
        {
            get
            {
                PdfInteger value = this["Size"] as PdfInteger;
                if (value != null)
                    return value.Value;
                else
                    return 0;
            }
            set{ this["Size"] = new PdfInteger(value); }
        }
        
        /// <summary>
        /// Each setter wraps the DateTime in a new PdfDateTime, which handles how it is written
        /// out.
        /// </summary>
        public DateTime CreationDate
        {
            get
            {
                PdfDateTime value = this["CreationDate"] as PdfDateTime;
                if (value != null)
                    return value.Value;
                else
                    return DateTime.MinValue;
            }
            set{ this["CreationDate"] = new PdfDateTime(value); }
        }

        public DateTime ModDate
        {
            get
            {
                PdfDateTime value = this["ModDate"] as PdfDateTime;
                if (value != null)
                    return value.Value;
                else
                    return DateTime.MinValue;
            }
            set{ this["ModDate"] = new PdfDateTime(value); }
        }
        
        /// <summary>
        /// The checksum is kept as the hex string object it was given.
        /// </summary>
        public PdfHexString CheckSum
        {
            get{ return this["CheckSum"] as PdfHexString;}
            set{ this["CheckSum"] = value;}
        }
        #endregion
    }
}
