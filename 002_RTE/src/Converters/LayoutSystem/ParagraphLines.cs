/*
 * Flows page items left to right into lines within a layout area, wrapping to a new line when an
 * item would cross the right inner border. Each line is its own child LayoutArea, and its height
 * grows to fit the tallest item on it. NewLine and End first push shorter items down so that their
 * bottoms line up. End must be called after the last item to close the final line and extend this
 * area's bottom.
 */
using System;
using System.Collections;
using System.Drawing;

namespace RTE.Converters.LayoutSystem
{
	internal class ParagraphLines : LayoutArea
	{
		private System.Collections.ArrayList paraLines = new ArrayList();
		/// <summary>
		/// The minimum height every new line starts with.
		/// </summary>
		private float initalLineHeight;
		private float lineHeight;
		private float lineSpacing;

		public ParagraphLines(LayoutArea baseArea, float leftBorder, float rightBorder, float topBorder, float lineHeight) :
			base(baseArea, leftBorder, rightBorder, topBorder)
		{
			this.initalLineHeight = lineHeight;
			AddNewLine();
		}

		public float LineSpacing
		{
			get { return lineSpacing; }
			set { lineSpacing = value; }
		}

		public LayoutArea LastLine
		{
			get
			{
				// The constructor already adds one line, so this is only a guard.
				if (this.paraLines.Count == 0) this.AddNewLine();
				return (LayoutArea) this.paraLines[this.paraLines.Count-1];
			}
		}

		private LayoutArea AddNewLine()
		{
			lineHeight = initalLineHeight;
			// Each line starts at the current Ypos and reaches this area's right border.
			LayoutArea area = new LayoutArea(this, 0, this.RightBorder, this.Ypos);
			this.paraLines.Add(area);
			return area;
		}

		public void NewLine()
		{
			AlignTextBottom();
			// The line is closed at its final height and at the cursor's x position before the
			// cursor moves down.
			LastLine.OuterBound.Bottom += lineHeight;
			LastLine.OuterBound.Right = cursor.X;

			cursor.X = InnerBound.Left;
			cursor.Y += lineHeight + lineSpacing;
			lineHeight = initalLineHeight;

			AddNewLine();
		}

		/// <summary>
		/// this function aligns the items on the last line on the baseline
		/// </summary>
		private void AlignTextBottom()
		{
			RectangleF tempBound;
			foreach(PageItem pgitem in LastLine.Items)
			{
				tempBound = pgitem.Bound;
				if(tempBound.Height < lineHeight)
				{
					// For example, with lineHeight 20 and an item 12 high, the item moves down by
					// 8.
					pgitem.Location.Y += lineHeight - tempBound.Height;
				}
			}
		}

		public void End()
		{
			AlignTextBottom();
			LastLine.OuterBound.Right = cursor.X;
			cursor.Y += lineHeight + lineSpacing;
			if (paraLines.Count == 1)
			{
				// This area narrows to the text only for a single-line paragraph.
				OuterBound.Right = LastLine.OuterBound.Right;
			}
			OuterBound.Bottom = Math.Max(OuterBound.Bottom, cursor.Y);
		}

		public void Layout(PageItem item)
		{
			RectangleF bound = item.Bound;
			// An item wider than the whole line still gets placed on the new line and overflows
			// it.
			if (cursor.X + bound.Width > InnerBound.Right)
			{
				NewLine();
			}
			item.Location.X = cursor.X;
			LastLine.Items.Add(item);
			cursor.X += bound.Width;
			lineHeight = Math.Max(lineHeight, bound.Height);
		}

		public void Layout(PageItem item, string linksource, string linktarget)
		{
			Layout(item);

			// add to link list
			if (linksource==null || linksource == "") return;

			// The link area uses item.Bound after Layout has set the item's position.
			Link link = new Link(linksource, item.Bound);

			LastLine.Items.Add(link);
		}

		public IEnumerator GetEnumerator()
		{
			return paraLines.GetEnumerator();
		}
	}
}
