using System.Drawing;
using System.Drawing.Imaging;

namespace RTE.Converters.LayoutSystem
{
	/// <summary>
	/// Render a layout into a graphics. With low quality.
	/// </summary>
	internal class GDIRender
	{
		private Graphics drawer;
		
		public GDIRender(Graphics graphics)
		{
			drawer = graphics;
		}

		/// <summary>
		/// Clears the whole surface first, so it draws one page at a time.
		/// </summary>
		public void RenderPage(Page page)
		{
			drawer.Clear(page.BackColor);
			foreach(PageItem item in page.Items)
			{
				RenderItem(item);
			}
		}
		
		private void RenderItem(PageItem item)
		{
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
		}
		
		private void RenderLine(Line line)
		{
			// Simply draw a line on Graphics g,from(X1,Y1) to (X2,Y2).
			if(line.Width > 0)
			{
				// Pens and brushes here are created per item and not disposed.
				this.drawer.DrawLine(new Pen(line.Color, line.Width), line.Location, line.Endpoint);
			}
		}
		
		private void RenderRectangle(Rect rect)
		{
			// Graphic g,on(x,y),width is width ,height is height .
			drawer.FillRectangle(new SolidBrush(rect.Color), rect.Location.X, rect.Location.Y, rect.Width, rect.Height);
			// The fill is always drawn; the border only when it has a positive width.
			if(rect.Border.Width > 0)
			{
				drawer.DrawRectangle(new Pen(rect.Border.Color, rect.Border.Width), rect.Location.X, rect.Location.Y, rect.Width, rect.Height); 
			}
		}

		private void RenderText(Text text)
		{
			// Graphic g,on(x,y) ,text is text.
			drawer.DrawString(text.Chars,text.Font,new SolidBrush(text.Color),text.Location);
		}

		private void RenderCircle(Circle circle)
		{
			// Graphic g,on(x,y),width is width ,height is height .
			drawer.FillEllipse(new SolidBrush(circle.Color), circle.Bound);
			drawer.DrawEllipse(new Pen(circle.Border.Color,circle.Border.Width), circle.Bound);
		}

		private void RenderImage(LayoutSystem.Image image)
		{
			// Images with a non-positive display size are skipped, since there is nothing to draw.
			if(image.Width > 0 && image.Height > 0)
			{
				drawer.DrawImage(image.Data, image.Bound, image.SrcRect, GraphicsUnit.Pixel);
			}
		}
	}
}
