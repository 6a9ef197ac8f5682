namespace RTE.Converters.Pdf
{
	/// <summary>
	/// Encapsulate PdfStream class
	/// </summary>
	public class PdfContentStream : PdfStream
	{
		public GraphicsState GraphicsState;
		
		public PdfContentStream()
		{
			this.GraphicsState = new GraphicsState(this);
		}

		//CN: this is a generic function for PdfStream class. not only used to add operations
		public void Add(Operation operation)
		{
			operation.Output(this.Writer);
		}

		public void Add(GraphicObject graphicObject)
		{
			graphicObject.Output(this.Writer);
		}

		public void PaintXObject(XObject xobj)
		{
			Add(new Operation("Do",xobj.ResourceKey));
		}

		//CN: Color set color appearance, it is a part of GraphicsState.
		public void SetColor(PdfColor color, bool forStroke)
		{
			Add(new Operation(color.Operator(forStroke), color.Components));
		}

		//CN: pdfImage must be an external object, this method will insert image in Page.Content, 
		//    but also you have to declear the this imageobject in page resources.objects.
		//R11.7.1 p225
		public void PaintImage(double x, double y, double w, double h, PdfImage pdfImage)
		{
			this.GraphicsState.Push();
			this.GraphicsState.CTM = TMatrix.Translation(x, y);

			//CN: set scale and convert Image to 1*1 standard size.
			this.GraphicsState.CTM = TMatrix.Scale(w, h); 

			Add(new Operation("Do",pdfImage.ResourceKey));
			this.GraphicsState.Pop();
		}

		public void PaintImage(double x, double y, double w, double h, double theta, PdfImage pdfImage)
		{
			this.GraphicsState.Push();
			this.GraphicsState.CTM = TMatrix.Translation(x, y);
			// The rotation comes before the scale, so it turns the scaled image, not the unit
			// square, about its lower-left corner, which is placed at x, y.
			this.GraphicsState.CTM = TMatrix.Rotation(theta);
			this.GraphicsState.CTM = TMatrix.Scale(w, h);

			Add(new Operation("Do",pdfImage.ResourceKey));
			this.GraphicsState.Pop();
		}
	}
}
