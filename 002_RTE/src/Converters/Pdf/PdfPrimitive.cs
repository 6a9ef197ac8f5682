/*
 * Supplies content-stream building blocks: coordinate and rectangle operands, path segments, the
 * affine matrix used by cm and in dictionaries, transparency-group dictionaries, and helpers that
 * draw text, filled bars and images. Path and text objects collect their operations and reach the
 * stream only when added to a PdfContentStream, while state and color operators are written at
 * once. The order of calls on the stream is therefore the order of the output.
 */
using System;
using System.IO;
using System.Globalization;
using System.Drawing;
using RTE.Converters.CodeLib;
using RTE.Converters.CodeLib.Png;

namespace RTE.Converters.Pdf
{	
	internal class Point : PdfObject
	{
		public double X;
		public double Y;

		public Point(double x, double y)
		{
			X = x;
			Y = y;
		}

		public override void Output(PdfWriter writer)
		{
			// Coordinates are rounded to four decimals in invariant culture, so a comma decimal
			// separator never appears; (1.23456, 2) writes "1.2346 2".
			writer.Write(string.Format(CultureInfo.InvariantCulture, "{0} {1}",Math.Round(X, 4),Math.Round(Y, 4)));
		}
	}
	
	internal class Rectangle : PdfObject
	{
		private double X;
		private double Y;
		private double Width;
		private double Height;
		
		public Rectangle(double x, double y, double width, double height)
		{
			X = x;
			Y = y;
			Width = width;
			Height = height;
		}

		/// <summary>
		/// Written bare as the operand of a rectangle path, giving width and height instead of the
		/// upper-right corner.
		/// </summary>
		public override void Output(PdfWriter writer)
		{//[llx lly width height]
			writer.Write(string.Format(CultureInfo.InvariantCulture, "{0} {1} {2} {3}",
				Math.Round(X,4),Math.Round(Y,4),Math.Round(Width,4),Math.Round(Height,4)));
		}
	}
	
	internal class SubPath : GraphicObject
	{
		public SubPath(double x, double y)
		{
			Add(new Operation("m",new Point(x, y))); 
		}

		public void LineTo(double x, double y)
		{
			Add(new Operation("l",new Point(x, y)));
		}

		public void AppendBezierCurve(double x1, double y1, double x2, double y2, double x3, double y3)
		{
			var curve = new BrezierCurve();
			curve.ControlStart = new Point(x1, y1);
			curve.ControlEnd = new Point(x2, y2);
			curve.End = new Point(x3, y3);

			Add(new Operation("c",curve));
		}

		/// <summary>
		/// v takes the current point as its first control point, so only the second control point
		/// and the end are given; y below instead reuses the end point as the second control point.
		/// </summary>
		public void AppendBezierCurveControlEnd(double x2, double y2, double x3, double y3)
		{
			var curve = new BrezierCurve();
			curve.ControlEnd = new Point(x2, y2);
			curve.End = new Point(x3, y3);

			Add(new Operation("v",curve));
		}

		public void AppendBezierCurveControlStart(double x1, double y1, double x3, double y3)
		{
			var curve = new BrezierCurve();
			curve.ControlStart = new Point(x1, y1);
			curve.End = new Point(x3, y3);
			Add(new Operation("y",curve));
		}
		
		public void Close()
		{
			Add(new Operation("h"));
		}
	}

	public class TMatrix : PdfArray
	{
		private const int N = 3;
		/// <summary>
		/// A 3×3 matrix in row-vector form: rows 0 and 1 hold the linear part and row 2 the
		/// translation, with the third column fixed at 0 0 1.
		/// </summary>
		private double[][] elems;

		public TMatrix()
		{
			elems = new double[N][];
			for (int i=0; i<N; i++)
			{
				elems[i] = new double[N];
			}
			for (int i=0; i<N; i++)
			{
				elems[i][i] = 1f;
			}
		}
		
		public TMatrix(double a, double b, double c, double d, double e, double f) : this()
		{
			elems[0][0] = a; elems[0][1] = b;
			elems[1][0] = c; elems[1][1] = d;
			elems[2][0] = e; elems[2][1] = f;
		}
		
		public static TMatrix Translation(double tx, double ty)
		{
			TMatrix m = new TMatrix();
			m.elems[2][0] = tx;
			m.elems[2][1] = ty;
			return m;
		}
		
		public static TMatrix Scale(double sx, double sy)
		{
			TMatrix m = new TMatrix();
			m.elems[0][0] = sx;
			m.elems[1][1] = sy;
			return m;
		}
		
		/// <summary>
		/// theta is in radians, as Math.Cos expects, and positive angles turn counterclockwise in
		/// PDF's y-up space; pi/2 gives about 0 1 -1 0 0 0.
		/// </summary>
		public static TMatrix Rotation(double theta)
		{
			TMatrix m = new TMatrix();
			m.elems[0][0] = + Math.Cos(theta);
			m.elems[0][1] = + Math.Sin(theta);
			m.elems[1][0] = - Math.Sin(theta);
			m.elems[1][1] = + Math.Cos(theta);
			return m;
		}

		public static TMatrix Skew(double alpha, double beta)
		{
			TMatrix m = new TMatrix();
			m.elems[0][1] = Math.Tan(alpha);
			m.elems[1][0] = Math.Tan(beta);
			return m;
		}

		public override void Output(PdfWriter writer)
		{//CN: only 6 vars are needed
			// elems is flattened row by row, skipping the constant third column, into the six
			// values a b c d e f; Translation(10, 20) writes 1 0 0 1 10 20.
			Items.Clear();
			for (int i=0; i<N; i++)
			{
				for (int j=0; j<(N-1); j++)
				{
					Items.Add(new PdfReal(elems[i][j]));
				}
			}
			base.Output(writer);
		}

		internal override void OutputToContentStream(PdfWriter writer)
		{
			Items.Clear();
			for (int i=0; i<N; i++)
			{
				for (int j=0; j<(N-1); j++)
				{
					Items.Add(new PdfReal(elems[i][j]));
				}
			}
			// Inside a content stream the six numbers are cm operands and take no brackets.
			writebrackets = false;
			base.Output(writer);
		}
	}

	//CN: Contained by form XObject
	public class XObjectGroup : PdfDictionary
	{
		public XObjectGroup(string subtype) : base("Group")
		{
			this["S"] = new PdfName(subtype);
		}
	}
	
	internal class XObjectTransparencyGroup : XObjectGroup
	{
		public XObjectTransparencyGroup() : base("Transparency")
		{
		}

		public PdfArray CS
		{//[color space type]
			get {return this["CS"] as PdfArray;}
			set {this["CS"] = value;}
		}

		public bool IsIsolated
		{
			get 
			{
				PdfBoolean b = this["I"] as PdfBoolean;
				if (b!=null)
					return b.Value;
				else
					return false;
			}
			set
			{
				this["I"] = new PdfBoolean(value);
			}
		}

		public bool IsKnockout
		{
			get
			{
				PdfBoolean b = this["K"] as PdfBoolean;
				if (b!=null)
					return b.Value;
				else
					return false;
			}
			set
			{
				this["K"] = new PdfBoolean(value);
			}
		}
	}

	internal class PdfMaker
	{

// --- Text ---		
		// draw text to stream
		public static void DrawText(PdfContentStream content, string text, double x, double y, PdfFont font, int size, Color color, double scaling, RenderMode mode)
		{
			// The translation and fill color sit between push and pop, so they do not leak into
			// later drawing on the same stream.
			content.GraphicsState.Push();
			content.GraphicsState.CTM = TMatrix.Translation(x, y);
			content.SetColor(PdfColor.From(color), false);
			content.Add(CreatePdfText(text, font, size, scaling, mode));
			content.GraphicsState.Pop();
		}

		// to create text with no reference to any stream (content)
		public static PdfText CreatePdfText(string text, PdfFont font, int size, double scaling, RenderMode mode)
		{
			var pstr = new PdfText();
			pstr.Begin();
			pstr.TextState.Font = new TextFont(font, size);
			pstr.TextState.RenderMode = mode;
			if (scaling != 100) {
				pstr.TextState.HorizontalScaling = scaling;
			}
			pstr.ShowText(text);
			pstr.End();

			return pstr;
		}

		// draw line to stream
		public static void DrawLine(PdfContentStream content, double x, double y, double width, double length, Color color)
		{
			Path pstring = new Path();
			// The line is a filled rectangle in which length is the horizontal extent and width
			// the thickness, so (0, 0, 2, 50) fills a 50 by 2 area at the origin.
			pstring.AddRectangle(x, y, length, width);
			pstring.Fill();
			// The color operator lands before the path because the path's operations reach the
			// stream only when the path is added.
			content.SetColor(PdfColor.From(color), false);
			content.Add(pstring);
		}
// ---  End Text --- 


// --- Image ---
		// create a pdfimage from System.Drawing.Image
		public static PdfImage CreateImage(Image image)
		{
			if (image is Bitmap)
				return CreateImage(image as Bitmap);
			else
				return CreateImage(new Bitmap(image));
		}

		// create a pdfimage from System.Drawing.Bitmap
		public static PdfImage CreateImage(Bitmap image)
		{
			PdfImage pdfImage = new PdfImage();
			pdfImage.Width = image.Width;
			pdfImage.Height = image.Height;
			pdfImage.BitsPerComponent = 8;
			pdfImage.ColorSpace = ColorSpace.DeviceRGB;

			// to store the image
			MemoryStream stream = new MemoryStream();

			 // Samples are packed row by row from the top, three bytes per pixel in R G B order; a
			 // 2×1 bitmap gives six bytes, and alpha is not kept.
			 for (int i = 0; i < image.Height; i++)
			 for (int j = 0 ; j < image.Width; j++)
			 {
				Color color = image.GetPixel(j, i);
				stream.WriteByte(color.R);
				stream.WriteByte(color.G);
				stream.WriteByte(color.B);
			 }

			FlateDecodeParam param = new FlateDecodeParam();
			param.BitsPerComponent = (int)pdfImage.BitsPerComponent;
			param.Colors = 3;
			param.Columns = pdfImage.Width;
			// Predictor 15 declares PNG prediction with a filter chosen per row; Columns and
			// Colors let a reader undo it after inflating, so they must match the data encoded
			// below.
			param.Predictor = 15;

			pdfImage.Filter = StreamFilter.FlateDecode;
			pdfImage.DecodeParm = param;

			// The stream is rewound so the PNG filter reads from the first byte; deflate runs
			// after prediction, the reverse of the decoding order declared above.
			stream.Position = 0;
			PngFilter.Encode(stream, pdfImage.Content, 3, pdfImage.Width);
			pdfImage.Content = FilterCoding.FlateEncode(pdfImage.Content);

			return pdfImage;
		}



// ---  End Image --- 
	}

}
