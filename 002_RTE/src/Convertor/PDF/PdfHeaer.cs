/*
 * Holds a document's PDF version and renders the header line, where the version's integer value
 * becomes the minor number after "%PDF-1.", then converts it to bytes.
 */
using System;

namespace RTE.Convertor.PDF
{
	/// <summary>
	/// PdfHeader class represents the header information for the document
	/// </summary>
	public class PdfHeaer
	{
		private PDFVersion version=PDFVersion.V13;
		public PdfHeaer(PDFVersion version)
		{
			this.version= version;
		}
		/// <summary>
		/// The parameterless form sets V14, replacing the field's V13 initial value.
		/// </summary>
		public PdfHeaer():this(PDFVersion.V14)
		{
		}
		public PDFVersion Version
		{
			get
			{
				return version;
			}
			set
			{
				this.version=value;
			}
		}
		public override String ToString()
		{
			return String.Format("%PDF-1.{0}\n", (int)version);
		}
		public byte[] ToPDF()
		{
			return PDFEncoder.convertToBytes(ToString(), null);
		}
	}
}
