using System;
using System.Collections;
using System.Drawing;

namespace RTE.Converters.LayoutSystem
{
	///<summary>
	/// Define a page in a <see cref="Layout"/>
	///</summary>
	public class Page
	{
		///<summary>
		/// The layout that contains this page.
		///</summary>
		public Layout Layout;

		public int PageIndex;
		public Color BackColor = Color.White;

		public ArrayList Items = new ArrayList();

		///<summary>The Content area of each page.</summary>
		public RectangleF ContentArea;

		public Page(Layout layout, int pageIndex)
		{
			Layout = layout;
			PageIndex = pageIndex;
		}

		public Page NextPage
		{
			get
			{
				// Asking for the next page of the last page creates a new page.
				return Layout.GetNextPage(this.PageIndex);
			}
		}

		internal void Add(PageItem item)
		{
			Items.Add(item);
		}

		internal void AddRange(ICollection items)
		{
			Items.AddRange(items);
		}
	}

	public class PageDecorator : PageItem
	{
		public string Text;
		public Font Font;
		public Color TextColor = Color.Black;

		public PageDecorator()
		{
			
		}

		public virtual void DecorateLayout(Layout layout)
		{}

		public override RectangleF Bound
		{
			get 
			{
				// Decorators have no bound; a decorator passed to Layout.Add would throw here.
				throw new Exception("The method or operation is not implemented.");
			}
		}
	}
}
