using System;

namespace RTE.Converters.Pdf
{
	/// <summary>
	/// Specifies the view of the document that will be presented to the user when he opens a bookmark.
	/// The view setting is expressed in a PDF array object.
	/// </summary>
	public class Destination : PdfArray
	{
		/// <summary>
		/// Mode of view when opened.
		/// </summary>
		public enum FitMode
		{
			/// <summary>
			/// Fit at left, top and zoom.
			/// </summary>
			XYZ,

			/// <summary>
			/// Fit to the whole page.
			/// </summary>
			Fit,

			/// <summary>
			/// Fit on the width of page at a position.
			/// </summary>
			FitH,

			/// <summary>
			/// Fit on the height of a page at a position.
			/// </summary>
			FitV,

			/// <summary>
			/// Fit to a rectangle.
			/// </summary>
			FitR,

			/// <summary>
			/// Fit to the bounding box.
			/// </summary>
			FitB,

			/// <summary>
			/// Fit to the width of the bounding box at a position.
			/// </summary>
			FitBH,

			/// <summary>
			/// Fit to the height of the bounding box at a position.
			/// </summary>
			FitBV
		};

		/// <summary>
		/// The page must come first and the mode name second; the Page and Mode properties read
		/// indices 0 and 1.
		/// </summary>
		internal Destination(PdfPage page,FitMode mode)
		{
			Items.Add(page);
			Items.Add(new PdfName(mode.ToString()));
		}

		/// <summary>
		/// Page
		/// </summary>
		public PdfPage Page
		{
			get
			{
				return Items[0] as PdfPage;
			}
			set
			{
				Items[0]=value;
			}
		}

		
		/// <summary>
		/// Fit mode
		/// </summary>
		public FitMode Mode
		{
			get
			{
				PdfName name=Items[1] as PdfName;
				// Throws if index 1 is not a PdfName.
				return (FitMode)Enum.Parse(typeof(FitMode),name.Name);
			}
			set
			{
				Items[1]=new PdfName(value.ToString());
			}
		}

		/// <summary>
		/// Fit at left, top and zoom.
		/// </summary>
		public static Destination FitPosition(PdfPage page,double left,double top,double zoom)
		{
			Destination dest=new Destination(page,FitMode.XYZ);
			dest.Items.Add(new PdfReal(left));
			dest.Items.Add(new PdfReal(top));
			dest.Items.Add(new PdfReal(zoom));
			return dest;
		}
		
		/// <summary>
		/// Fit to the whole page.
		/// </summary>
		public static Destination FitPage(PdfPage page)
		{
			Destination dest=new Destination(page,FitMode.Fit);
			return dest;
		}

		/// <summary>
		/// Fit on the width of page at a position.
		/// </summary>
		public static Destination FitWidth(PdfPage page,double top)
		{
			Destination dest=new Destination(page,FitMode.FitH);
			dest.Items.Add(new PdfReal(top));
			return dest;
		}

		/// <summary>
		/// Fit on the height of a page at a position.
		/// </summary>
		public static Destination FitHeight(PdfPage page,double left)
		{
			Destination dest=new Destination(page,FitMode.FitV);
			dest.Items.Add(new PdfReal(left));
			return dest;
		}

		/// <summary>
		/// Fit to a rectangle.
		/// </summary>
		public static Destination FitRectangle(PdfPage page, PdfRectangle rect)
		{
			Destination dest=new Destination(page,FitMode.FitR);	
			// The rectangle's numbers follow the mode name.
			dest.Items.AddRange(rect.Items);
			return dest;
		}

		/// <summary>
		/// Fit to the bounding box.
		/// </summary>
		public static Destination FitBoundingBox(PdfPage page)
		{
			Destination dest=new Destination(page,FitMode.FitB);
			return dest;
		}

		/// <summary>
		/// Fit to the width of the bounding box at a position.
		/// </summary>
		public static Destination FitBoundingBoxWidth(PdfPage page,double top)
		{
			Destination dest=new Destination(page,FitMode.FitBH);
			dest.Items.Add(new PdfReal(top));
			return dest;
		}

		/// <summary>
		/// Fit to the height of the bounding box at a position.
		/// </summary>
		public static Destination FitBoundingBoxHeight(PdfPage page,double left)
		{
			Destination dest=new Destination(page,FitMode.FitBV);
			dest.Items.Add(new PdfReal(left));
			return dest;
		}
	}
}
