namespace RTE.Converters.Pdf
{
	/// <summary>
	/// Base class for all the PDF primitive objects.
	/// </summary>
	public abstract class PdfObject
	{
		//object information
		public PdfDocument Document;
		public uint ID;
		public ushort Generation=0;

		//object attribute
		public bool IsIndirect;
		/// <summary>
		/// Subclasses that start with a delimiter such as "&lt;&lt;", "[" or "/" clear this so no
		/// space is written before them.
		/// </summary>
		protected bool needStartSeparator=true; 
		protected bool needEndSeparator=false; 
		
		/// <summary>
		/// Return a string reference to the indirect object.
		/// </summary>
		internal string Ref
		{
			get
			{
				// Indirect reference form, e.g. ID 12 generation 0 gives "12 0 R".
				return ID+" "+Generation+" R";
				
			}
		}
		
		
		/// <summary>
		/// Return a string identifier for the indirect object.
		/// </summary>
		public string Identifier
		{
			get
			{
				return ID+" "+Generation;
			}
		}

		/// <summary>
		/// Check whether it needs separator when behind some other output.
		/// </summary>
		internal bool NeedSeparator
		{
			get
			{
				// An indirect object is written as a reference, which begins with a digit, so it
				// always needs a separating space.
				return IsIndirect||needStartSeparator;
			}
		}

		/// <summary>
		/// Write the object to the PDF file.
		/// </summary>
		public abstract void Output(PdfWriter writer);

		/// <summary>
		/// Write the indirect object without the reference package, that is xxx obj...endobj
		/// </summary>
		/// <param name="writer"></param>
		internal void OutputHead(PdfWriter writer)
		{
			writer.Write(this.Identifier);
			writer.Write(" obj");
			if (needStartSeparator)
				writer.WriteSeparator();
		}

		/// <summary>
		/// Write the indirect object without the reference package, that is xxx obj...endobj
		/// </summary>
		/// <param name="writer"></param>
		internal void OutputTail(PdfWriter writer)
		{
			// Names set this because a following "endobj" would otherwise run into the name's
			// characters.
			if (needEndSeparator)
				writer.WriteSeparator();
			writer.WriteLine("endobj");
		}
		
		/// <summary>
		/// Write the object to the content stream of a page.
		/// </summary>
		internal virtual void OutputToContentStream(PdfWriter writer)
		{
			Output(writer);
		}

		/// <summary>
		/// Write the object to the stream object.
		/// </summary>
		internal void OutputToObjectStream(PdfWriter writer)
		{
			// Indirect objects are written in place as a reference; direct ones are written
			// inline.
			if(IsIndirect)
				writer.Write(this.Ref);
			else
				this.Output(writer);
		}



	}
}
