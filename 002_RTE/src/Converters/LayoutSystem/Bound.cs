using System;
using System.Drawing;

namespace RTE.Converters.LayoutSystem
{
	/// <summary>
	/// A box given by its four edges; Width is Right-Left and Height is Bottom-Top.
	/// </summary>
	public class Bound : IBound
	{
		private float left, right, top, bottom;

		/// <summary>
		/// Start value of a union: inverted, so any box widens it.
		/// </summary>
		public static Bound Empty
		{
			get { return new Bound(float.MaxValue, float.MinValue, float.MaxValue, float.MinValue); }
		}

		public Bound()
		{
		}

		public Bound(float left, float right, float top, float bottom)
		{
			this.left = left;
			this.right = right;
			this.top = top;
			this.bottom = bottom;
		}

		public Bound(RectangleF rect) : this(rect.Left, rect.Right, rect.Top, rect.Bottom)
		{
		}

		public Bound(Bound copy) : this(copy.left, copy.right, copy.top, copy.bottom)
		{
		}

		/// <summary>
		/// The inner box of outer, in outer's own coordinates.
		/// </summary>
		public Bound(Bound outer, Padding padding) : this(outer, new Border(0, Color.Empty), padding)
		{
		}

		public Bound(Bound outer, Border border, Padding padding)
			: this(padding.Left + border.Width, outer.Width - padding.Right - border.Width,
				padding.Top + border.Width, outer.Height - padding.Bottom - border.Width)
		{
		}

		public float Left { get { return left; } set { left = value; } }
		public float Right { get { return right; } set { right = value; } }
		public float Top { get { return top; } set { top = value; } }
		public float Bottom { get { return bottom; } set { bottom = value; } }
		public float Width { get { return right - left; } }
		public float Height { get { return bottom - top; } }

		public bool Contains(PointF p)
		{
			return p.X >= left && p.X <= right && p.Y >= top && p.Y <= bottom;
		}
	}

	/// <summary>
	/// What a LayoutArea holds: page items and child areas.
	/// </summary>
	public abstract class LayoutAreaItem
	{
		public abstract RectangleF Bound { get; }

		public abstract void MoveLocation(float displaceX, float displaceY);
	}

	public class ParagraphStyle : BoxStyle
	{
		private float lineHeight = -1;
		public float FirstLineIndent = 0;
		public float LineSpacing = 0;

		/// <summary>
		/// Height of the first line; the font's line height unless set.
		/// </summary>
		public float LineHeight
		{
			get { return lineHeight >= 0 ? lineHeight : Font.GetHeight(); }
			set { lineHeight = value; }
		}
	}

	public class TableStyle : BoxStyle
	{
		/// <summary>-1 means not set.</summary>
		public int CellPadding = -1;
		public int CellSpacing = -1;
	}

	/// <summary>
	/// Default styles of a container; each one not set here comes from the parent's set.
	/// </summary>
	public class StyleSet
	{
		private ItemContainer owner;
		private ParagraphStyle paragraphStyle;
		private BoxStyle boxStyle;
		private ListStyle listStyle;
		private TableStyle tableStyle;
		private PictureStyle pictureStyle;

		public StyleSet(ItemContainer owner)
		{
			this.owner = owner;
		}

		private StyleSet Inherited
		{
			get { return owner.Parent.Styles; }
		}

		public ParagraphStyle ParagraphStyle
		{
			get { return paragraphStyle != null ? paragraphStyle : Inherited.ParagraphStyle; }
		}

		public BoxStyle BoxStyle
		{
			get { return boxStyle != null ? boxStyle : Inherited.BoxStyle; }
		}

		public ListStyle ListStyle
		{
			get { return listStyle != null ? listStyle : Inherited.ListStyle; }
		}

		public TableStyle TableStyle
		{
			get { return tableStyle != null ? tableStyle : Inherited.TableStyle; }
		}

		public PictureStyle PictureStyle
		{
			get { return pictureStyle != null ? pictureStyle : Inherited.PictureStyle; }
		}

		public void Set(ParagraphStyle style) { paragraphStyle = style; }
		public void Set(BoxStyle style) { boxStyle = style; }
		public void Set(ListStyle style) { listStyle = style; }
		public void Set(TableStyle style) { tableStyle = style; }
		public void Set(PictureStyle style) { pictureStyle = style; }
	}
}
