namespace RTE.Converters.Pdf
{
	/// <summary>
	/// FixedPrint dictionary
	/// </summary>
	internal class FixedPrint : PdfDictionary
	{
		public FixedPrint() : base("FixedPrint"){}

		public TMatrix Matrix
		{
			get
			{
				return this["Matrix"] as TMatrix;
			}
			set
			{
				this["Matrix"] = value;
			}
		}

		// In PDF RM 1.7, see page 645
		// the bounding box for the watermark is transformed as the watermark is fixed-printed. The lower-left 
		// corner of the transformed bounding box is then translated by the horizontal and vertical distances 
		// specified by the values of H and V, respectively. The transformed and translated bounding box is 
		// then mapped into the normalized default user space of the watermark, whose origin is at 
		// the lower--left corner of the media box of the first page on which the watermark appears.
		
		/// <summary>
		/// H - horizontal displacement (to the right)
		/// </summary>
		public double HorizontalShift
		{
			get
			{
				PdfReal h = this["H"] as PdfReal;
				if(h != null)
				{
					return h.Value;
				}
				return 0;
			}
			set
			{
				this["H"] = new PdfReal(value);
			}
		}
		
		/// <summary>
		///  V - vertical displacement above the page's bottom edge
		/// </summary>
		public double VerticalShift
		{
			get
			{
				PdfReal v = this["V"] as PdfReal;
				if(v != null)
				{
					return v.Value;
				}
				return 0;
			}
			set
			{
				this["V"] = new PdfReal(value);
			}
		}
	}
}
