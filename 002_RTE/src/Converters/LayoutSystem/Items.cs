using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Imaging;

namespace RTE.Converters.LayoutSystem
{
	internal class LayoutGlobal
	{
		public static float LastXRange = 0;
		public static float LastHeight = 0;
		public static bool PrevBoxInline = false;
		public LayoutGlobal()
		{
		}
	}

	///<summary>
	/// Defines a border style
	///</summary>
	public struct Border
	{
		///<summary>
		/// Border width in pixel
		///</summary>
		public float Width;
		
		///<summary>
		/// Border Color
		///</summary>
		public Color Color;

		///<summary>
		/// Constructor
		///</summary>
		///<param name="width">Border width(pixel)</param>
		///<param name="color">Border Color</param>
		public Border(float width, Color color)
		{
			Width = width;
			Color = color;
		}
	}
	///<summary>
	/// An abstract item which will be drawed.
	///</summary>
	public abstract class PageItem : LayoutAreaItem
	{
		public PointF Location;
		
		public Color Color = Color.Black;
		
		///<summary>
		/// Tells whether the item needs to be visited or not
		///</summary>
		public virtual bool Visible
		{
			get
			{
				// Transparent items (alpha 0) are treated as invisible by both renderers.
				return this.Color.A > 0 ;	
			}
		} 

		///<summary>
		/// Move to new location.
		///</summary>
		public virtual void ChangeLocation(PointF newLocation)
		{
			Location = newLocation;
		}
		
		///<summary>
		/// Displace this item
		///</summary>
		public override void MoveLocation(float displaceX, float displaceY)
		{
			Location.X += displaceX;
			Location.Y += displaceY;
		}

		///<summary>
		/// Split action taken for overflow items at page break
		///</summary>
		///<param name="contentArea">The bounding rectangle of the item</param>
		///<param name="firstPart">The first ouput Item, which is the item show at the current page.</param>
		///<param name="secondPart">The second output Item, which is the item show at the new page.</param> 
		public virtual void Split(RectangleF contentArea, out ArrayList firstPart, out ArrayList secondPart)
		{
			firstPart = new ArrayList();
			secondPart = new ArrayList();
			firstPart.Add(this);
		}
	}
	

	#region Could be re-used class
	///<summary>
	/// Render <c ref="Circle"/> items
	///</summary>
	internal class Circle : PageItem
	{
		public float Radius;
		public Border Border;
		public override RectangleF Bound
		{
			get
			{
				// Location is the top-left of the bounding square, not the centre.
				return new RectangleF(Location.X, Location.Y, Radius * 2, Radius * 2);
			}
		}
	}
	///<summary>
	/// Render <c ref="src"/> item or others
	///</summary>
	internal class Image:PageItem
	{
		public int Width;
		public int Height;

		public System.Drawing.Image Data;
		
		///<summary>
		/// Source rectangle within the image data
		///</summary>
		public RectangleF SrcRect;

		public Image(){}

		public Image(PointF locaction, int width, int height, RectangleF srcRect, System.Drawing.Image data)
		{
			Location = locaction;
			Width = width;
			Height = height;
			SrcRect = srcRect;
			Data = data;
		}

		public override RectangleF Bound
		{
			get
			{
				return new RectangleF(Location.X, Location.Y, Width, Height);
			}
		}
		
		/// <summary>
		/// Cuts at the content-area bottom; the source height is scaled by the ratio of image
		/// pixels to display pixels so each part shows its share. E.g. a 200px-high display of a
		/// 400px image with 50px left on the page takes 100 source rows for the first part.
		/// </summary>
		public override void Split(RectangleF contentArea, out ArrayList firstPart, out ArrayList secondPart)
		{
			firstPart = new ArrayList();
			secondPart = new ArrayList();
			// Holds the display height of the first part, truncated to whole pixels; the second
			// part gets the rest.
			int width = (int)(contentArea.Bottom - this.Location.Y);
			RectangleF src = SrcRect.IsEmpty ? new RectangleF(0, 0, Data.Width, Data.Height) : SrcRect;
			float h = src.Height * (contentArea.Bottom - this.Location.Y) / this.Height; // The height of cut image
			Image firstImage = new Image(this.Location, Width, width, new RectangleF(src.X, src.Y, src.Width, h), Data);
			Image secondImage = new Image(new PointF(this.Location.X, contentArea.Top), this.Width, this.Height - width, new RectangleF(src.X, src.Y + h, src.Width, src.Height - h), Data);
			firstPart.Add(firstImage);
			secondPart.Add(secondImage);
		}
	}
	
	///<summary>
	/// Defines a layout, which contains a set of page
	///</summary>
	public class Layout
	{
		public ArrayList Pages = new ArrayList();

		private PageStyle pageStyle;
        
        /// <summary>
        /// Getter and Setter for pageStyle
        /// </summary>
        public PageStyle PageStyle 
        {
            get 
            {
                return pageStyle;
            }
            set 
            {
                pageStyle = value;
                // The content area is recalculated only when a whole PageStyle is assigned; later
                // changes to the same style's margins or size are not picked up.
                contentArea = pageStyle.GetContentArea();
            }
        }

		public RectangleF contentArea;

		private int CurrentPageIndex = 0;
		///<summary>
		/// Constructor
		///</summary>
		public Layout()
		{
			// This constructor leaves the page style null and the content area empty, so the first
			// page gets an empty content area.
			NewPage();
		}

		///<summary>
		/// Constructor
		///</summary>
		public Layout(PageStyle pageStyle)
		{
			this.PageStyle = pageStyle;
			NewPage();
		}

		public Page NewPage()
		{
			Page page = new Page(this, Pages.Count);
			page.ContentArea = this.contentArea;
			Pages.Add(page);
			return page;
		}

		public float Width
		{
			get
			{
				return this.contentArea.Width + pageStyle.Margin.Left + pageStyle.Margin.Right;
			}
		}

		public float Height
		{
			get
			{
				return this.contentArea.Height + pageStyle.Margin.Top + pageStyle.Margin.Bottom;
			}
		}

		/// <summary>
		/// Creates a new page only when moving past the last one, so the current index is always
		/// valid.
		/// </summary>
		public void SwitchToNextPage()
		{
			if(CurrentPageIndex + 1 == Pages.Count)
			{
				NewPage();
			}
			CurrentPageIndex ++;
		}

		public Page CurrentPage
		{
			get
			{
				return (Page)Pages[CurrentPageIndex];
			}
		}

		/// <summary>
		/// A negative index is clamped to 0, and missing pages up to the index are created on
		/// demand.
		/// </summary>
		public Page GetPage(int pageIndex)
		{
			if(pageIndex < 0) pageIndex = 0;
			while(pageIndex >= Pages.Count)
			{
				NewPage();
			}
			return (Page)Pages[pageIndex];
		}

		public Page GetNextPage(int currentPageIndex)
		{
			return GetPage(currentPageIndex+1);
		}

		public void Add(PageItem item)
		{
			// Item y is treated as a flowing offset across pages: e.g. with a content height of
			// 1000, y = 2300 goes two pages ahead of the current page at y 300 plus the top
			// margin.
			int i = (int) Math.Floor(item.Location.Y / contentArea.Height);
			int pageIndex = CurrentPageIndex + i;
			item.ChangeLocation(new PointF(item.Location.X, item.Location.Y - (i * contentArea.Height) + contentArea.Top));
			ArrayList firstPart;
			ArrayList secondPart;
			// Items that fit are added unchanged; otherwise the split remainder is placed on the
			// next page, and further pages if it still overflows.
			if(item.Location.Y + item.Bound.Height <= this.contentArea.Bottom)
			{
				GetPage(pageIndex).Add(item);
			}
			else
			{
				// According the top edge of content area of current page, split the item into two part.
				item.Split(this.contentArea, out firstPart, out secondPart);
				GetPage(pageIndex).AddRange(firstPart);
				Add(pageIndex + 1, secondPart);
			}
		}
		
		/// <summary>
		/// Items here already have page-relative positions, so no page offset is computed; a part
		/// that keeps overflowing recurses once per extra page.
		/// </summary>
		private void Add(int pageIndex, ArrayList pageItems)
		{
			for(int i = 0; i < pageItems.Count; i++)
			{
				PageItem item = (PageItem)pageItems[i];
				if(item.Location.Y + item.Bound.Height <= contentArea.Bottom)
				{
					GetPage(pageIndex).Add(item);
				}
				else
				{
					ArrayList firstPart;
					ArrayList secondPart;
					item.Split(contentArea, out firstPart, out secondPart);
					GetPage(pageIndex).AddRange(firstPart);
					Add(pageIndex + 1, secondPart);
				}
			}
		}
		
		public void Add(ArrayList pageItems)
		{
			// Single-page mode puts every item on the first page without splitting and grows the
			// content height to the lowest item bottom.
			if(this.PageStyle.IsSinglePage)
			{
				Page page = (Page)Pages[0];
				float height = 0;
				foreach(object o in pageItems)
				{
					PageItem item = (PageItem)o;
					page.Add(item);
					height = Math.Max(height, item.Bound.Bottom);
				}
				this.contentArea.Height = height;
				return;
			}

			foreach(object obj in pageItems)
			{
				PageItem item = (PageItem)obj;
				Add(item);
			}
		}

		public void AddPageDecorator(PageDecorator decorator)
		{
			decorator.DecorateLayout(this);
		}
	}
	///<summary>
	/// Render <c ref="Line"/> items
	///</summary>
	internal class Line : PageItem
	{
		public PointF Endpoint;

		public float Width;

		/// <summary>
		/// Constructor
		/// </summary>
		public Line()
		{
		}

		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="start">Start of this line</param>
		/// <param name="end">End of this line.</param>
		///<param name="width">Line width</param>
		///<param name="color">Line color</param>
		public Line(PointF start, PointF end, float width, Color color)
		{
			Location = start;
			Endpoint = end;
			Width = width;
			this.Color = color;
		}

		public override RectangleF Bound
		{
			get
			{
				float left = Math.Min(Location.X, Endpoint.X);
				float right = Math.Max(Location.X, Endpoint.X);
				float top = Math.Min(Location.Y, Endpoint.Y);
				float bottom = Math.Max(Location.Y, Endpoint.Y);
				return new RectangleF(left, top, right - left, bottom - top);
			}
		}

		public override void ChangeLocation(PointF newLocation)
		{
			float displaceX = newLocation.X - Location.X;
			float displaceY = newLocation.Y - Location.Y;
			Location = newLocation;
			this.Endpoint.X += displaceX;
			this.Endpoint.Y += displaceY;
		}

		public override void MoveLocation(float displaceX, float displaceY)
		{
			base.MoveLocation(displaceX, displaceY);
			Endpoint.X += displaceX;
			Endpoint.Y += displaceY;
		}

		///<param name="contentArea"></param>
		///<param name="firstPart">
		/// The first part of the Item, to be added to the first page after the split action
		///</param>
		///<param name="secondPart">
		/// The second part of this Item, to be added to the second page.
		///</param>
		public override void Split(RectangleF contentArea, out ArrayList firstPart, out ArrayList secondPart)
		{
			firstPart = new ArrayList();
			secondPart = new ArrayList();
			float y = contentArea.Bottom;
			// Finds where the line crosses the page bottom by linear interpolation; a horizontal
			// line would divide by zero here.
			float newX = Location.X + (y - Location.Y)*(Endpoint.X - Location.X)/(Endpoint.Y - Location.Y);
			firstPart.Add(new Line(Location, new PointF(newX, y), this.Width, this.Color));
			// The remainder starts at the top of the next page and the end point is moved up by
			// one content height.
			secondPart.Add(new Line(new PointF(newX, contentArea.Top), new PointF(this.Endpoint.X, this.Endpoint.Y - contentArea.Height), this.Width, this.Color));
		}
	}

	internal class Link : PageItem
	{
		public string Source;
		private RectangleF Rect;

		public Link(string source, Bound bound)
		{
			Source = source;
			Location = new PointF(bound.Left, bound.Top);
			// Only the size of this rectangle is used later; the position comes from Location, so
			// moves are honoured.
			Rect = new RectangleF(bound.Left, bound.Top, bound.Width, bound.Height);
		}

		public Link(string source, RectangleF bound)
		{
			Source = source;
			Location = new PointF(bound.Left, bound.Top);
			Rect = bound;
		}
		public override RectangleF Bound
		{
			get
			{
                return new RectangleF(Location.X, Location.Y, Rect.Width, Rect.Height);
            }
		}

		
	}

	///<summary>
	/// Render <c ref="Rect"/> item
	///</summary>
	internal class Rect : PageItem
	{
		public float Width;
		public float Height;
		public Border Border;

		public Rect()
		{
		}
		public Rect(PointF location, float width, float height, Color color, Border border)
		{
			Location = location;
			Width = width;
			Height = height;
			Color = color;
			this.Border = border;
		}

		public override RectangleF Bound
		{
			get
			{
				return new RectangleF(Location.X, Location.Y, Width, Height);
			}
		}
		public override void Split(RectangleF contentArea, out ArrayList firstPart, out ArrayList secondPart)
		{
			firstPart = new ArrayList();
			secondPart = new ArrayList();
			// The first part fills down to the content bottom; the second keeps the remaining
			// height and starts at the content top.
			float h = contentArea.Bottom - Location.Y;
			firstPart.Add(new Rect(Location, Width, h, Color, this.Border));
			secondPart.Add(new Rect(new PointF(Location.X, contentArea.Top), Width, Height - h, Color, this.Border));
		}
	}

	///<summary>
	/// Render <c ref="Text"/> iems
	///</summary>
	internal class Text : PageItem
	{
		public string Chars;
		public Font Font;

		public override RectangleF Bound
		{
			get
			{
				return new RectangleF(Location, GraphicsTool.MeasureString(Chars, Font));
			}
		}
		
		public override void Split(RectangleF contentArea, out ArrayList firstPart, out ArrayList secondPart)
		{
			// It is impossible for text split 
			firstPart = new ArrayList();
			secondPart = new ArrayList();
			// Text cannot be cut: it stays on this page if its upper half fits, otherwise the
			// whole item moves to the top of the next page.
			if(Location.Y + this.Font.Height / 2 < contentArea.Bottom)
			{
				firstPart.Add(this);
			}
			else
			{
				Location.Y = contentArea.Top;
				secondPart.Add(this);
			}
		}
	}
	#endregion
}
