using System;
using System.Drawing;

namespace RTE.Converters.LayoutSystem
{
	public class PageHeader : PageDecorator
	{
		public Alignment Alignment = Alignment.Left;

		
		public bool DrawLine = true;
		public Color LineColor = Color.Gray;
		public float LineSize = 1.0f;

		protected bool isHeader = true;

		public PageHeader()
		{			
		}

		/// <summary>
		/// Adds items to the pages that exist now, so it must run after all content is laid out;
		/// pages created later get no header or footer.
		/// </summary>
		public override void DecorateLayout(Layout layout)
		{
			float xStart = layout.contentArea.Left;
			// A header sits one font height plus 4px above the content area; a footer starts 4px
			// below it.
			float yStart = isHeader ? layout.contentArea.Top - this.Font.Height - 4 : layout.contentArea.Bottom + 4;
			Bound contentBound = new Bound(layout.contentArea);
			// "&p" becomes the 1-based page number and "&P" the total page count, so a separate
			// text item is made for each page in that case.
			if(this.Text.IndexOf("&p") >= 0 || this.Text.IndexOf("&P") >= 0)
			{
				foreach(Page p in layout.Pages)
				{
					Text text = CreateTextItem(xStart, yStart, contentBound);
					text.Chars = this.Text.Replace("&p", (p.PageIndex + 1).ToString()).Replace("&P", layout.Pages.Count.ToString());
					p.Add(text);
				}
			}
			else
			{
				// Without page numbers, one text item is shared by all pages.
				Text text = CreateTextItem(xStart, yStart, contentBound);
				foreach(Page p in layout.Pages)
				{
					p.Add(text);
				}
			}

			if(this.DrawLine)
			{
				yStart = isHeader ? layout.contentArea.Top - 4 : layout.contentArea.Bottom + 2;
				Line line = new Line(new PointF(layout.contentArea.Left, yStart), new PointF(layout.contentArea.Right, yStart), this.LineSize, LineColor);
				
				foreach(Page p in layout.Pages)
				{
					p.Add(line);	
				}
			}
		}

		private Text CreateTextItem(float xPos, float yPox, Bound container)
		{
			Text item = new Text();
			item.Chars = this.Text;
			item.Font = this.Font;
			item.Color = this.TextColor;
			item.Location = new PointF(xPos, yPox);
			Bound itemBound = new Bound(item.Bound);
			// The returned point is used as a displacement from the starting position, not as an
			// absolute location.
			PointF target = LayoutArea.HandleAlignment(container, itemBound, this.Alignment);
			item.MoveLocation(target.X, target.Y);
			return item;
		}
	}

	///<summary>
	/// Render a footer on every page of the layout
	///</summary>
	public class PageFooter : PageHeader
	{
		/// <summary>
		/// A footer has no rule line unless DrawLine is set again.
		/// </summary>
		public PageFooter()
		{
			isHeader = false;
			DrawLine = false;
		}
	}

	///<summary>
	/// Render a watermark on every page of the layout
	///</summary>
	public class Watermark : PageDecorator
	{
		///<summary>
		/// The angle at which the the watermark is rotated.
		///</summary>
		public double Rotation;

		///<summary>
		/// Specifies the opacity. Value ranges from 0.0 to 1.0.
		///</summary>
		public double Opacity;

		///<summary>
		/// true if the font should be gdi font, and false if true type font.
		///</summary>
		public bool StrokeFont;

		///<summary>
		/// Specifies whether the watermark should be displayed in the viewer or not.
		///</summary>
		public bool InView;
		
		///<summary>
		/// Specifies whether the watermark should be be printed or not.
		///</summary>
		public bool InPrint;

		public Watermark()
		{
		}

		/// <summary>
		/// The same watermark instance is added to every page; the PDF generator relies on this to
		/// build it only once.
		/// </summary>
		public override void DecorateLayout(Layout layout)
		{
			foreach(Page p in layout.Pages)
			{
				p.Add(this);
			}
		}
	}
}
