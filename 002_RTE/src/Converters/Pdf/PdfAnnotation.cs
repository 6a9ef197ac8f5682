/*
 * AnnotationAppearance maps the normal, rollover and down appearances to the N, R and D keys.
 * AnnotationBorder keeps its values in fields and turns them into array items only when it is
 * output.
 */
namespace RTE.Converters.Pdf
{
	internal class AnnotationAppearance : PdfDictionary
	{
		public AppearanceSet Normal
		{
			get
			{
				return this["N"] as AppearanceSet;
			}
			set
			{
				this["N"] = value;
			}
		}

		public AppearanceSet Rollover
		{
			get
			{
				return this["R"] as AppearanceSet;
			}
			set
			{
				this["R"] = value;
			}
		}
		
		public AppearanceSet Down
		{
			get
			{
				return this["D"] as AppearanceSet;
			}
			set
			{
				this["D"] = value;
			}
		}
	}




	internal class AnnotationBorder : PdfArray
	{
		public double HorizontalCornerRadius = 0;
		public double VerticalCornerRadius = 0;
		public double BorderWidth = 1;
		public LineDashPattern DashPattern = null;

		public override void Output(PdfWriter writer)
		{
			// Rebuilds the items from the fields on every write, so repeated output never adds
			// duplicates. With the defaults, it writes three reals for 0, 0 and 1.
			Items.Clear();
			Items.Add(new PdfReal(HorizontalCornerRadius));
			Items.Add(new PdfReal(VerticalCornerRadius));
			Items.Add(new PdfReal(BorderWidth));
			if(DashPattern != null)
			{
				Items.Add(DashPattern);
			}
			base.Output (writer);
		}

	}
}
