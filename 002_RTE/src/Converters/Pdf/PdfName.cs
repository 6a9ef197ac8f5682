namespace RTE.Converters.Pdf
{
	/// <summary>
	/// PDF name object. An symbolic label used in various place in PDF.
	/// </summary>
	public class PdfName:PdfObject
	{
		public string Name;

		public PdfName(string name)
		{
			Name=name;
			needStartSeparator=false;
			// A name must be followed by a separator before "endobj".
			needEndSeparator=true;
		}

		public string Value
		{
			get
			{
				return Name;
			}
		}

		public override string ToString()
		{
			return Name;
		}

		public override void Output(PdfWriter  writer)
		{
			writer.Write("/"+Name);
		}

	}
}
