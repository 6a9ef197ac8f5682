/*
 * Converts a Layout into a PdfDocument. CreatePDFDocument makes one PDF page per layout page, sets
 * currentPage, and sends each visible item by type to a render method that writes paths, text,
 * images, link annotations or watermarks into that page. Layout coordinates are pixels with y
 * growing downward. ccx and ccy convert them to points and flip y against pageHeight, which is set
 * once from the page size before any item is drawn. The fonts and waterMarkObjects caches belong
 * to one generator instance, and each static entry point builds a fresh generator.
 */
using System;
using System.Collections;
using System.IO;
using System.Drawing;
using System.Drawing.Imaging;
using RTE.Converters.Pdf;
using RTE.Converters.CodeLib;
using System.Text;
using Path = RTE.Converters.Pdf.Path;

namespace RTE.Converters.LayoutSystem
{
	///<summary>
	/// Summary description for PDFGenerator.
	///</summary>
	public class PDFGenerator
	{
		
		/// <summary>
		/// Saves with the document's default settings; unlike GetPdfBytes, this path sets no
		/// security options and no stream compression.
		/// </summary>
		public static void SavePDF(string filepath, Layout layout)
		{
			PdfDocument doc = new PDFGenerator().CreatePDFDocument(layout);
			doc.Save(filepath);
		}

		public static byte[] GetPdfBytes(Layout layout)
		{
			return GetPdfBytes(layout, null);
		}

		/// <summary>
		/// securityOptions may be null, as the one-argument overload passes. Both settings are
		/// assigned before Output so they affect the bytes written to the memory stream.
		/// </summary>
		public static byte[] GetPdfBytes(Layout layout, PdfSecurityOptions securityOptions)
		{
			PdfDocument doc = new PDFGenerator().CreatePDFDocument(layout);
			doc.SecurityOptions = securityOptions;
			doc.CompressStream = true;
			MemoryStream ms = new MemoryStream();
			doc.Output(ms);
			return ms.ToArray();
		}

		public static PdfDocument CreatePdfDocument(Layout layout)
		{
			return new PDFGenerator().CreatePDFDocument(layout);
		}


		///<summary>
		/// Indique la page courante du document lors de la synthèse
		///</summary>
		private PdfPage  currentPage;

		/// <summary>
		/// Maps a key built in GetFont (name without spaces plus style suffix) to a PdfFont, so
		/// each distinct font is registered with the document only once.
		/// </summary>
		private Hashtable fonts = new Hashtable();

		///<summary>
		/// Height of the current page, which is used to convert between the different coordinate system.
		///</summary>
		private float pageHeight;

		///<summary>
		/// Create a pdf document from a layout
		///</summary>
		public PdfDocument CreatePDFDocument(Layout layout)
		{
			PdfDocument pdfDoc = new PdfDocument(PaperSize.InPixels(layout.PageStyle.PageSize));
			pdfDoc.Catalog.PageLayout = PageLayout.OneColumn;
			// One height serves every page, and ccy depends on it. Example: a page 1000 px tall
			// gives pageHeight 750 pt.
			pageHeight = PixelToPoint(layout.PageStyle.PageSize.Height);

			foreach(Page page in layout.Pages)
			{
				// currentPage must be set before RenderItem, because every render method writes
				// into it.
				currentPage = pdfDoc.NewPage();
				foreach(PageItem item in page.Items)
				{
					RenderItem(item);
				}
			}
			return pdfDoc;
		}


#region Item render methods
		///<summary>
		/// Handler for PdfRender
		///</summary>
		private void RenderItem(PageItem item)
		{
			// Visible is false when the colour alpha is 0, so transparent items produce no output.
			// Items of any type not listed below are ignored.
			if(!item.Visible) return;
			if(item is Line)
			{
				RenderLine(item as Line);
			}
			else if(item is Rect)
			{
				RenderRectangle(item as Rect);
			}
			else if(item is Text)
			{
				RenderText(item as Text);
			}
			else if(item is Circle)
			{
				RenderCircle(item as Circle);
			}
			else if(item is LayoutSystem.Image)
			{
				RenderImage(item as LayoutSystem.Image);
			}
			else if(item is Link)
			{
				CreateLinkAction(item as Link);
			}
			else if(item is Watermark)
			{
				AddWatermark(item as Watermark);
			}
		}

		
		private float ccx(float x)
		{
			return PixelToPoint(x);
		}

		private double ccx(double x)
		{
			return PixelToPoint(x);
		}

		/// <summary>
		/// Flips the y axis. Example: with pageHeight 750, y = 100 px becomes 750 - 75 = 675 pt
		/// from the bottom.
		/// </summary>
		private float ccy(float y)
		{
			return this.pageHeight - PixelToPoint(y);
		}

		private double ccy(double y)
		{
			return this.pageHeight -  PixelToPoint(y);
		}

		///<summary>
		/// Convert pixel to point length.
		///</summary>
		///<remarks>
		/// 1 pixel = 1/96 inch 1 point = 1/72 inch => px * 72 / 96
		///</remarks>
		private static float PixelToPoint(float px)
		{
			// Example: 200 px gives 150 pt.
			return px * 3f / 4f;
		}

		///<remarks>
		/// 1 pixel = 1/96 inch 1 point = 1/72 inch => px * 72 / 96
		///</remarks>
		private static double PixelToPoint(double px)
		{
			return px * 3.0 / 4.0;
		}

		private PdfRectangle ConvertRectangle(RectangleF rect)
		{
			// PDF rectangles start at their lower-left corner, so the flipped bottom edge y +
			// height is passed. Example: y = 100, height = 40 gives ccy(140).
			return new PdfRectangle(ccx(rect.X), ccy(rect.Y+ rect.Height), PixelToPoint(rect.Width), PixelToPoint(rect.Height));
		}
		#region Render Line
		///<summary>
		/// Handler for PdfRender
		///</summary>
		private void RenderLine(Line line)
		{
			if(line.Width > 0)
			{
				currentPage.Content.GraphicsState.LineWidth = line.Width;
				// The second argument is true here for the stroke colour. RenderRectangle uses
				// false for the fill colour.
				currentPage.Content.SetColor(PdfColor.From(line.Color),true);
				Path path = new Path();
				SubPath subPath = new SubPath(ccx(line.Location.X), ccy(line.Location.Y));
				subPath.LineTo(ccx(line.Endpoint.X), ccy(line.Endpoint.Y));
				path.AddSubPath(subPath);
				path.Stroke();

				currentPage.Content.Add(path);
			}
		}
		#endregion

		#region Render Rectangle
		///<summary>
		/// Handler for PdfRender
		///</summary>
		private void RenderRectangle(Rect rect)
		{
			currentPage.Content.GraphicsState.LineWidth = rect.Border.Width;
			currentPage.Content.SetColor(PdfColor.From(rect.Border.Color),true);
			currentPage.Content.SetColor(PdfColor.From(rect.Color),false);

            Path path = new Path();

            // The lower-left corner comes from the bottom edge, y + height, flipped.
            path.AddRectangle(ccx(rect.Location.X), ccy(rect.Location.Y + rect.Height), PixelToPoint(rect.Width), PixelToPoint(rect.Height));
			path.FillAndStroke();
			currentPage.Content.Add(path);
		}
		#endregion
		#region Render Circle
		///<summary>
		/// Handler for PdfRender
		///</summary>
		private void RenderCircle(Circle circle)
		{
			currentPage.Content.GraphicsState.LineWidth = circle.Border.Width;
			currentPage.Content.SetColor(PdfColor.From(circle.Border.Color),true);
			currentPage.Content.SetColor(PdfColor.From(circle.Color),false);
            Path path = new Path();
            // This is the standard cubic Bezier constant for circles. Each of the four curves
            // below draws one quarter, and the offset is a * r, about 5.52 for r = 10.
            double a = 0.5522847498;
            // Location is the top-left corner of the bounding square, matching Circle.Bound, so
            // the centre is one radius in on each axis.
            float xcenter = circle.Location.X + circle.Radius;
            float ycenter = circle.Location.Y + circle.Radius;
            float r = circle.Radius;
            // The path starts at the rightmost point and ends back there, closing the outline
            // before fill and stroke.
            SubPath subPath = new SubPath(this.ccx(xcenter + r), this.ccy(ycenter));
            subPath.AppendBezierCurve(this.ccx(xcenter + r), this.ccy(ycenter + a * r), this.ccx(xcenter + a * r), this.ccy(ycenter + r), this.ccx(xcenter), this.ccy(ycenter + r));
            subPath.AppendBezierCurve(this.ccx(xcenter - a * r), this.ccy(ycenter + r), this.ccx(xcenter - r), this.ccy(ycenter + a * r), this.ccx(xcenter - r), this.ccy(ycenter));
            subPath.AppendBezierCurve(this.ccx(xcenter - r), this.ccy(ycenter - a * r), this.ccx(xcenter - a * r), this.ccy(ycenter - r), this.ccx(xcenter), this.ccy(ycenter - r));
            subPath.AppendBezierCurve(this.ccx(xcenter + a * r), this.ccy(ycenter - r), this.ccx(xcenter + r), this.ccy(ycenter - a * r), this.ccx(xcenter + r), this.ccy(ycenter));
            path.AddSubPath(subPath);
            path.FillAndStroke();
            currentPage.Content.Add(path);
        }
		#endregion
		#region Render Text
		private PdfFont GetFont(Font font, PdfDocument pdfDoc)
		{
			// Example: bold italic "Times New Roman" gives "TimesNewRoman,BoldItalic", and italic
			// alone gives "TimesNewRoman,Italic".
			string segment = font.Name.Replace(" ","");
			if(font.Bold)
			{
				segment += ",Bold";
			}
			if(font.Italic)
			{
				if(!font.Bold) {segment += ",";}
				segment += "Italic";
			}

			if(!fonts.ContainsKey(segment))
			{
				PdfFont pdfFont = PdfFont.From(font);
				pdfDoc.AddFontResource(pdfFont);
				fonts[segment] = pdfFont;
			}
			return (PdfFont)fonts[segment];
		}

		///<summary>
		/// Handler for PdfRender
		///</summary>
		private void RenderText(Text text)
		{
			currentPage.Content.SetColor(PdfColor.From(text.Color), false);
			// Push and the later Pop keep this translation from affecting items drawn after the
			// text.
			currentPage.Content.GraphicsState.Push();
			// Location is the top of the text box, so the origin moves down by the font size in
			// points to reach the baseline.
			currentPage.Content.GraphicsState.CTM = TMatrix.Translation(ccx(text.Location.X), ccy(text.Location.Y)-text.Font.SizeInPoints);
			PdfFont pdfFont = GetFont(text.Font, currentPage.Document);
			PdfText pdfText = new PdfText();
			pdfText.Begin();
			pdfText.TextState.RenderMode = RenderMode.Fill;
		
			Pair pair;
			Encoding encoding;
			// Each Pair holds an encoding tag and a run of characters. ASCII runs use the text's
			// own font. Other runs use big-endian Unicode and the font named in the literal, at
			// the same size and style.
			foreach(object obj in TextEncoding.GroupTextByEncoding(text.Chars))
			{
				pair = (Pair)obj;
				encoding =  pair.Left.ToString() == "ascii" ? Encoding.ASCII : Encoding.BigEndianUnicode;
				pdfFont = pair.Left.ToString() == "ascii" ? GetFont(text.Font, currentPage.Document) : GetFont(new Font("宋体", text.Font.Size, text.Font.Style), currentPage.Document);
				// The point size is truncated to an integer.
				pdfText.TextState.Font = new TextFont(pdfFont, (int)text.Font.SizeInPoints); 
				pdfText.ShowText(pair.Right.ToString(), encoding);
			}
										
			pdfText.End();
			currentPage.Content.Add(pdfText);
			currentPage.Content.GraphicsState.Pop();

			// Handle underline
			if(text.Font.Underline)
			{
				// The underline is a separate 1 px line drawn one pixel above the bottom of the
				// measured text bound. It goes through RenderLine, after Pop, so it uses the same
				// conversions.
				Line line=new Line(
					new PointF(text.Bound.X,text.Bound.Y+text.Bound.Height-1),
					new PointF(text.Bound.X+text.Bound.Width,text.Bound.Y+text.Bound.Height-1),
					1,text.Color);
				RenderLine(line);
			}
		}
		#endregion

        private Hashtable waterMarkObjects = new Hashtable();

		#region AddWatermark
		///<summary>
		/// Handler for PdfRender
		///</summary>
		private void AddWatermark(Watermark watermark)
		{
			// Watermark.DecorateLayout adds the same instance to every page. The form object is
			// therefore built once, from the first page that reaches it, and reused on later
			// pages.
			if(!waterMarkObjects.ContainsKey(watermark))
			{
				FormXObject wftf = currentPage.CreateWatermark(watermark.Text, Encoding.Default, GetFont(watermark.Font, currentPage.Document), (int) watermark.Font.SizeInPoints,
					watermark.TextColor, watermark.StrokeFont,
					this.ccx(watermark.Location.X), this.ccy(watermark.Location.Y), watermark.Rotation, watermark.Opacity);

				WaterMark wxo = new WaterMark(wftf);
				wxo.View = watermark.InView;
				wxo.Print = watermark.InPrint;
				waterMarkObjects[watermark] = wxo;
			}
			((WaterMark)waterMarkObjects[watermark]).AddToPage(currentPage, true);
		}
		#endregion
		#region Render Image
		///<summary>
		/// Handler for PdfRender
		///</summary>
		private void RenderImage(LayoutSystem.Image image)
		{
			System.Drawing.Image img = image.Data;

			// Crop the image by source rectangle
			if(((int)image.SrcRect.Height) < image.Data.Height - 1 && ((int)image.SrcRect.Height) > 0)
			{
				Bitmap bmpOut = new Bitmap((int)image.SrcRect.Width,(int)image.SrcRect.Height);
				Graphics g = Graphics.FromImage(bmpOut);
				g.DrawImage(image.Data, new RectangleF(PointF.Empty, bmpOut.Size), image.SrcRect, GraphicsUnit.Pixel);
				img = bmpOut;
			}
			
			PdfImage pdfImage = PdfMaker.CreateImage(img);
			// The image is registered with the document and with the page resources before
			// PaintImage refers to it.
			currentPage.Document.AddXObject(pdfImage);
			currentPage.Resources.AddXObject(pdfImage);
			// Painted from its lower-left corner, y + Height, and scaled to Width by Height
			// converted to points.
			currentPage.Content.PaintImage(ccx(image.Location.X), ccy(image.Location.Y + image.Height), PixelToPoint(image.Width), PixelToPoint(image.Height),pdfImage);
		}
		#endregion

		///<summary>
		/// Handler for PdfRender
		///</summary>
		private void CreateLinkAction(Link link)
		{
			LinkAnnot linkAnnot = new LinkAnnot();
			// The clickable area is the link's bound converted to a PDF rectangle. The URI action
			// opens Source.
			linkAnnot.Rect = ConvertRectangle(link.Bound);
			linkAnnot.BorderStyle = new AnnotationBorderStyle();
			linkAnnot.BorderStyle.Style = BorderStyle.Underline;
            URIAction action = new URIAction(link.Source);
            linkAnnot.Action = action;
			currentPage.Annots.Add(linkAnnot);
		}

		#endregion
	}

}
