using System;
using System.Drawing;
using RTE.Converters.Pdf;

namespace RTE.Converters.LayoutSystem
{
	
	///<summary>
	///Background: This style defines the presentational attributes for a general, dynamically-generated visible 
	///area. Such an area (similar to a separate "window" in HTML) would typically lack decoration, such as 
	///controls, scrolling, floatation, overlap, and so on, that an application (or user-agent) might use to manage 
	///it. This style might then be used to define the initial "window" that a document would be "rendered into." 
	///</summary>
	public class Background
	{
		public string		ImagePath;

		///<summary>
		/// Enumeration value to indicte if the background is repeat
		///</summary>
		public BackgroundRepeat	Repeat;

		///<summary>
		/// enumeration value to indicate if the background is fixed
		///</summary>
		public bool			IsFixed;

		public Background()
		{
		}
	}
	public class ItemStyle
	{
		public string FontFamily = "Times New Roman";
		private Font font;

		public Font Font
		{
			get
			{
				// The cached font is rebuilt when the family name or size no longer matches; a
				// change to FontStyle alone keeps the old font.
				if(font == null || font.FontFamily.Name != this.FontFamily || font.Size != this.FontSize)
				{
                    // Quotes are removed only from family names containing "3 of 9".
                    if ((this.FontFamily != null) && (this.FontFamily != "") && (this.FontFamily.IndexOf("3 of 9") >= 0)) this.FontFamily = this.FontFamily.Replace("'", "");

					font = new Font(this.FontFamily, this.FontSize, this.FontStyle);
				}
				return font;
			}
			set
			{
				// Setting a font copies its family, size and style back into the fields so the
				// getter returns the same font.
				font = value;
				this.FontFamily = font.FontFamily.Name;
				this.FontSize = font.Size;
				this.FontStyle = font.Style;
			}
		}
		public float FontSize = 12.0f;
		public System.Drawing.FontStyle FontStyle = System.Drawing.FontStyle.Regular;
		public Color FontColor = Color.Black;
		public Color FillColor = Color.Transparent;
		public Alignment Align = Alignment.Left;
		public Floating Float = Floating.None;

		public float VerticalShift = 0;

		public bool PageBreakBefore = false;
		public bool PageBreakAfter = false;
	}

	///<summary>
	///<c ref="BoxStyle"/> defines the style of the inline, relative block, block, and 
	/// block related element (etc, table, block-table)
	///</summary>
	public class BoxStyle : ItemStyle
	{
		public Margin Margin;
		public Padding Padding;
		public Border Border = new Border(0f, Color.Black);

		public float Width;
		public float Height;
		public bool DisplayInline = false;

		public Background Background;

		public BoxStyle()
		{
		}
	}
	
	///<summary>
	/// ListStyle defines the style of list elements.
	///</summary>
	public class ListStyle : ItemStyle
	{
		public LeadingSymbol LeadingSymbol = LeadingSymbol.Disc;
		public float ItemSpacingRatio = 0.2f;
		public float LeadingSymbolSpacingRatio = 0.4f;

		///<summary>
		/// Size of the space between list items 
		///</summary>
		public float ItemSpacing
		{
			get
			{
				// Spacing scales with the font: e.g. a 20px line height gives 4px between items.
				return Font.Height * ItemSpacingRatio;
			}
		}
		///<summary>
		///Size of the space between the leading symbol and content. 
		///</summary>
		public float LeadingSymbolSpacing
		{
			get
			{
				// Uses the font's em size, not its line height, e.g. 12 gives 4.8.
				return Font.Size * LeadingSymbolSpacingRatio;
			}
		}
	}

		
	/// <summary>
	/// Margin in pixel
	/// </summary>
	public struct Margin
	{
		/// <summary>
		/// The left margin
		/// </summary>
		public float Left;

		/// <summary>
		/// The right margin
		/// </summary>
		public float Right;

		/// <summary>
		/// The top margin
		/// </summary>
		public float Top;

		/// <summary>
		/// The bottom margin
		/// </summary>
		public float Bottom;
		public Margin(float margin)
		{
			Left = Right = Top = Bottom = margin;
		}

		/// <summary>
		/// Constructor
		/// </summary>
		public Margin(float left, float right, float top, float bottom)
		{
			Left = left;
			Right = right;
			Top = top;
			Bottom = bottom;
		}
	}

	/// <summary>
	/// Padding in pixel
	/// </summary>
	public struct Padding
	{
		/// <summary>
		/// Padding at the left
		/// </summary>
		public float Left;

		/// <summary>
		/// Padding at the right.
		/// </summary>
		public float Right;

		/// <summary>
		/// Padding at the top
		/// </summary>
		public float Top;

		/// <summary>
		/// Padding at the bottom.
		/// </summary>
		public float Bottom;
		public Padding(float padding)
		{
			Left = Right = Top = Bottom = padding;
		}
		///<summary>
		/// Constructor
		///</summary>
		///<param name="left">Padding at the left</param>
		///<param name="right">Padding at the right</param>
		///<param name="top">Padding at the top</param>
		///<param name="bottom">Padding at the bottom</param>
		public Padding(float left, float right, float top, float bottom)
		{
			Left = left;
			Right = right;
			Top = top;
			Bottom = bottom;
		}
	}
	public class PageStyle
	{
		private SizeF pagesize;
		public SizeF PageSize
		{
			get{return pagesize;}
			set 
			{
				pagesize  = value;
			}
		}

		private Margin margin;

		public float FontSizeZoomFactor = 1;
		public PageStyle()
		{
			// Defaults to A4 in pixels with margins of 20 left/right, 30 top and 25 bottom.
			pagesize = PaperSize.A4.ToPixels();
			margin = new Margin(20f, 20f, 30f, 25f);
		}

		public Margin Margin
		{
			get{return margin;}
			set{margin = value;}
		}

		public bool IsSinglePage = false;
		/// <summary>
		/// Content area is the page minus the margins; a margin wider than the page gives a
		/// negative size.
		/// </summary>
		public RectangleF GetContentArea()
		{
			return new RectangleF(this.Margin.Left, this.Margin.Top, this.PageSize.Width - this.Margin.Left - this.Margin.Right, this.PageSize.Height - this.Margin.Top - this.Margin.Bottom);
		}
	}
}
