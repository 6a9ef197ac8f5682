/*
 * Declares the base item and container types and the block containers: boxes, lists, sections, and
 * tables with rows and cells. Every item gets its Parent when it is added, and style lookups walk
 * up that chain to the first container with its own StyleSet, so items must be attached before
 * their styles are read. Box collects consecutive inline items into a pending Paragraph. It closes
 * that paragraph when a block item or page break arrives, and at the latest in PrepairLayout.
 * Tables assign grid column indexes to cells while honouring row and column spans, then derive
 * column widths from cell widths and spread leftover table width over columns that have none.
 */
using System;
using System.Collections;
using System.Drawing;
using System.ComponentModel;
using System.Drawing.Imaging;

namespace RTE.Converters.LayoutSystem
{
    #region DocumentItem
	/// <summary>
	/// Description of a item in document.
	/// </summary>
	public abstract class DocumentItem
	{
		/// <summary>
		/// Set by the container's Add method; it stays null on the document root.
		/// </summary>
		public ItemContainer    Parent;

		/// <summary>
		/// A non-empty LinkSource makes ParagraphLines add a Link area over the laid-out item.
		/// </summary>
		public string   LinkSource;
		public string   LinkTarget;

		///<summary>
		/// The area which this item covers.
		/// Given in target's coordinate system.
        /// It has no meaning untill Layouted
		///</summary>
		internal Bound Bound;

		/// <summary>
		/// May be null, as for PageBreak, so callers must check.
		/// </summary>
		public abstract ItemStyle ItemStyle
		{
			get;
		}

		///<summary>
		/// Prepair document layout.
		/// This method is invoked before any other layouting method.
		/// It can be used to do some preparation.
		///</summary>
		public virtual void PrepairLayout(LayoutBuilder builder)
		{
		}

        /// <summary>
        /// Estimates the width range of this item.
        /// </summary>
        public abstract LengthRange GetWidth();
	}
    #endregion

    #region ItemContainer
    /// <summary>
	/// A DocumentItem containing other items
	/// </summary>
	public abstract class ItemContainer : DocumentItem
	{
		/// <summary>
		/// Null means inherit the parent's set.
		/// </summary>
		private StyleSet styles;

		/// <summary>
		/// Default style to apply if LocalStyle is not set.
		/// </summary>
		public StyleSet Styles
		{
			get
			{
				// Recurses up the Parent chain. A container with no own set and no Parent throws
				// NullReferenceException here.
				return styles==null ? Parent.Styles : styles;
			}
			set
			{
				styles = value;
			}
		}

		/// <summary>
		/// Create a new style if No own style exist.
		/// </summary>
		public StyleSet OwnStyles
		{
			get
			{
				// Creates an empty set owned by this container; from then on, Styles no longer
				// inherits.
				return styles==null ? styles = new StyleSet(this) : styles;
			}
		}
	}
    #endregion

	#region Box
    /// <summary>
	/// Description of a box container.
	/// A box can contain other items
	/// The items are seperated into these classes:
	/// From page item objects,
	///		Runs contains non styled text items
	///		Picture contains picture
	///		other item objects direct under box
	///		contains all other items
	/// </summary>
	public class Box : ItemContainer
	{
		internal LayoutArea LayoutArea;
		private BoxStyle style;
		public ArrayList Items = new ArrayList();

        /// <summary>
        /// A paragraph still being filled with consecutive inline items; it is not yet in Items.
        /// </summary>
        Paragraph para = null;

		public Box()
		{
		}

		/// <summary>
		/// For example, text, text, table, text produces Items = [Paragraph(text, text), table],
		/// with the last text held in para until PrepairLayout flushes it.
		/// </summary>
		public void Add(DocumentItem item)
		{
			if (item == null) return;

			// This must come before the ItemStyle reads below, because an inherited style resolves
			// through Parent.
			item.Parent = this;
            if (item.ItemStyle != null && item.ItemStyle.PageBreakBefore)
			{
                // The pending paragraph is flushed first so that the page break follows the text
                // that came before the item.
                if (para != null)
                {
                    Items.Add(para);
                    para = null;
                }
				Items.Add(new PageBreak());
			}
            if (item is ParagraphItem)
            {
                if (para == null)
                {
                    para = new Paragraph();
                    para.Parent = this;
                }
                // Dispatches to Paragraph.Add(DocumentItem), which flattens rich text and resets
                // item.Parent to the paragraph.
                para.Add(item);
            }
            else
            {
                if (para != null)
                {
                    Items.Add(para);
                    para = null;
                }
                Items.Add(item);
            }
            if (item.ItemStyle != null && item.ItemStyle.PageBreakAfter)
            {
                if (para != null)
                {
                    Items.Add(para);
                    para = null;
                }
                Items.Add(new PageBreak());
            }
		}

		/// <summary>
		/// Children stack vertically, so the maxima of their minimums and maximums are taken rather
		/// than sums. The result is fixed only if every child is. For example, children (10 fixed)
		/// and (0, 30) give (10, 30); padding of 5 and 5 then gives (20, 40). A pending paragraph
		/// is not counted until PrepairLayout flushes it.
		/// </summary>
		public override LengthRange GetWidth()
		{
			LengthRange range = new LengthRange(0);
			foreach (DocumentItem item in Items)
			{
                LengthRange itemRange = item.GetWidth();
				if (!itemRange.IsFixed) range.IsFixed = false;
				range.Min = Math.Max(range.Min, itemRange.Min);
				range.Max = Math.Max(range.Max, itemRange.Max);
			}

            range += new LengthRange(Style.Padding.Left + Style.Padding.Right);
			return range;
		}

        public override void PrepairLayout(LayoutBuilder builder)
        {
            // Only this trailing paragraph receives the box's text style; paragraphs flushed
            // during Add keep their inherited styles.
            if (para != null)
            {
                CopyTextStyle(Style, para.OwnStyle);
                Items.Add(para);
                para = null;
            }

            // Children are prepared after the flush so that the trailing paragraph is included.
            foreach (DocumentItem item in Items)
            {
                item.PrepairLayout(builder);
            }
        }

        /// <summary>
        /// Copies alignment, font, font color and fill, e.g. from an inherited style into an own one.
        /// </summary>
        internal static void CopyTextStyle(BoxStyle from, BoxStyle to)
        {
            // Only these seven members are copied; padding, page-break flags and other members of
            // the target keep their values.
            to.Align = from.Align;
            to.Font = from.Font;
            to.FontColor = from.FontColor;
            to.FontFamily = from.FontFamily;
            to.FontSize = from.FontSize;
            to.FontStyle = from.FontStyle;
            to.FillColor = from.FillColor;
        }

        public void HandleAlignment()
        {
            // Reads LayoutArea, which must already be assigned or this throws
            // NullReferenceException.
            LayoutArea.HandleAlignment(Style.Align, LayoutArea.Items);
        }

		public BoxStyle Style
		{
			get
			{
				// Falls back to the BoxStyle of the parent's style set.
				return style==null ? Parent.Styles.BoxStyle : style;
			}
			set
			{
				style = value;
			}
		}

		public BoxStyle OwnStyle
		{
			get
			{
				return style==null ? style = new BoxStyle() : style;
			}
		}

		public override ItemStyle ItemStyle
		{
			get
			{
				return Style;
			}
		}
	}
	#endregion

    #region List
    /// <summary>
	/// Description of a unordered list container.
	/// </summary>
	internal class List : ItemContainer
	{
		private ListStyle style;
		public ArrayList Items = new ArrayList();

		public List()
		{
		}

		/// <summary>
		/// Unlike Box, no paragraph grouping happens here; inline items are stored directly.
		/// </summary>
		public void Add(DocumentItem item)
		{
			item.Parent = this;
			Items.Add(item);
		}

		/// <summary>
		/// Uses the same stacking rule as Box.GetWidth, but adds no padding.
		/// </summary>
		public override LengthRange GetWidth()
		{
			LengthRange range = new LengthRange(0);
			foreach (DocumentItem item in Items)
			{
				LengthRange itemRange = item.GetWidth();
				if (!itemRange.IsFixed) range.IsFixed = false;
				range.Min = Math.Max(range.Min, itemRange.Min);
				range.Max = Math.Max(range.Max, itemRange.Max);
			}
			return range;
		}

        public override void PrepairLayout(LayoutBuilder builder)
        {
            foreach (DocumentItem item in Items)
            {
                item.PrepairLayout(builder);
            }
        }

		public ListStyle Style
		{
			get
			{
				return style==null ? Parent.Styles.ListStyle : style;
			}
			set
			{
				style = value;
			}
		}

		public override ItemStyle ItemStyle
		{
			get
			{
				return Style;
			}
		}

		public ListStyle OwnStyle
		{
			get
			{
				return style==null ? style = new ListStyle() : style;
			}
		}
	}
	#endregion
	
    #region Section
	/// <summary>
	/// A section container.
	/// Sections seperated the document into different sections.
	/// </summary>
	internal class Section : Box
	{
		public string Title;

		/// <summary>
		/// This field hides Box.Style. Code inside Box, such as GetWidth, PrepairLayout and
		/// HandleAlignment, still reads Box.Style, while ItemStyle below returns this SectionStyle.
		/// </summary>
		public new SectionStyle Style = new SectionStyle();

		public override ItemStyle ItemStyle
		{
			get
			{
				return Style;
			}
		}

		public override LengthRange GetWidth()
		{
			throw new Exception("The method or operation is not implemented.");
		}
	}
	#endregion

    #region Table
    /// <summary>
	/// A table
	/// </summary>
	internal class Table : ItemContainer
	{
		/// <summary>
		/// Zero or less means unspecified; GetColumnWidths replaces it with the default width.
		/// </summary>
		public float Width = 0;
		private TableStyle style;

		public ArrayList Rows = new ArrayList();

		/// <summary>
		/// Set by CalculateColumnIndexForCells as a running maximum that is never lowered.
		/// </summary>
		private int ColumnCount = 0;

		public void Add(TableRow row)
		{
			row.Parent = this;
			Rows.Add(row);
		}

		/// <summary>
		/// A Box's flushed items are unpacked recursively, and only TableRows among them are kept;
		/// other item types are dropped.
		/// </summary>
		public void Add(DocumentItem item)
		{
			if (item is TableRow)
			{
				Add(item as TableRow);
			}
			else if (item is Box)
			{
				foreach (DocumentItem child in (item as Box).Items)
				{
					Add(child);
				}
			}
		}

		public override LengthRange GetWidth()
		{
			return new LengthRange(Width);
		}

		public override void PrepairLayout(LayoutBuilder builder)
		{
			// Applied only when CellPadding is positive. Each cell gets its own style, carrying
			// the inherited text style and this padding.
			if (Style.CellPadding > 0)
			{
				foreach(TableRow row in Rows)
				{
					foreach (TableCell cell in row.Cells)
					{
						// cell.Style is read before cell.OwnStyle replaces the inherited style.
						Box.CopyTextStyle(cell.Style, cell.OwnStyle);
						cell.OwnStyle.Padding = new Padding(Style.CellPadding);
					}
				}
			}
			// Loop through rows preparing layout for each
			foreach(TableRow row in this.Rows)   
			{
				// Runs after the padding step so that cells are prepared with their final styles.
				row.PrepairLayout (builder);
			}
		}

		public TableStyle Style
		{
			get
			{
				return style==null ? Parent.Styles.TableStyle : style;
			}
			set
			{
				style = value;
			}
		}

		public TableStyle OwnStyle
		{
			get
			{
				return style==null ? style = new TableStyle() : style;
			}
		}

		public override ItemStyle ItemStyle
		{
			get
			{
				return Style;
			}
		}

		/// <summary>
		/// The column count is the widest row's sum of ColumnSpans. The grid marks slots already
		/// filled by cells from earlier rows that span downward, and each cell takes the next free
		/// column. For example, with row 0 = A(RowSpan 2), B and row 1 = C: A gets column 0 and
		/// marks (0,0) and (1,0), B gets column 1, and C skips the occupied column 0 and gets
		/// column 1.
		/// </summary>
		internal void CalculateColumnIndexForCells()
		{
			foreach (TableRow row in Rows)
			{
				int rowWidth = 0;
				foreach (TableCell cell in row.Cells)
				{
					rowWidth += cell.ColumnSpan;
				}
				ColumnCount = Math.Max(ColumnCount, rowWidth);
			}

			bool[,] grid = new bool[Rows.Count, ColumnCount];
			for (int i=0; i<Rows.Count; i++)
			{
				int col = 0;
				TableRow row = (TableRow) Rows[i];
				for (int j=0; j<row.Cells.Count; j++)
				{
					// found a empty cell
					for (; grid[i,col]; col++) {}

					TableCell cell = (TableCell) row.Cells[j];
					cell.ColumnIndex = col;
					for (int t=0; t<cell.ColumnSpan; t++)
					{
						// Row spans are clipped at the last row.
						for (int s=0; s<cell.RowSpan && i + s < Rows.Count; s++)
						{
							grid[i + s, col] = true;
						}
						col++;
					}
				}
			}
		}

        /// <summary>
        /// Width is reset to the default when it is unset or wider than the default. Each cell's
        /// width is split evenly over its spanned columns, and each column keeps the largest share.
        /// Columns still at zero then share the leftover: Width 300 with columns [100, 0, 0] gives
        /// [100, 100, 100]. If the defined widths already reach Width, zero columns stay zero and
        /// nothing is scaled down.
        /// </summary>
        public float[] GetColumnWidths(float defaultTableWidth)
        {
            if (Width <= 0 || Width > defaultTableWidth) 
            {
                Width = defaultTableWidth;
            }

            CalculateColumnIndexForCells();

            // calcuate column width base on cells
            float[] widths = new float[ColumnCount];
            foreach(TableRow row in Rows)
            {
                foreach(TableCell cell in row.Cells)
                {
                    int col = cell.ColumnIndex;
                    // A fixed measured width is written back into the cell, so later calls reuse
                    // it. A non-fixed range leaves the width at 0.
                    if (cell.Width==0)
                    {
                        LengthRange range = cell.GetWidth();
                        if (range.IsFixed)
                        {
                            cell.Width = range.Min;
                        }
                    }
                    float w = cell.Width / cell.ColumnSpan;
                    for (int j=0; j<cell.ColumnSpan; j++)
                    {
                        widths[col] = Math.Max(widths[col], w);
                        col++;
                    }
                }
            }

            float sumWidth = 0;
            int undefined = 0;
            foreach (float width in widths)
            {
                if (width == 0) undefined++;
                else sumWidth += width;
            }       

            // The leftover is shared only among undefined columns and only when there is room.
            if (undefined > 0 && sumWidth < Width)
            {
                float w = (Width - sumWidth) / undefined;
                for (int j=0; j< widths.Length; j++)
                {
                    if (widths[j] == 0) widths[j] = w;
                }
            }
            return widths;
        }
	}
	#endregion

	#region TableCell
	/// <summary>
	/// A table cell
	/// </summary>
	internal class TableCell : Box
	{
		/// <summary>
		/// Meaningful only after CalculateColumnIndexForCells has run.
		/// </summary>
		internal int ColumnIndex;
		public int ColumnSpan = 1;
		public int RowSpan = 1;
		/// <summary>
		/// Zero means unspecified; GetColumnWidths may fill it in from a fixed content width.
		/// </summary>
		public float Width = 0;
	}

	#endregion

    #region TableRow
    /// <summary>
	/// A table row
	/// </summary>
	internal class TableRow : ItemContainer
	{
		private ParagraphStyle style;

		public ArrayList Cells = new ArrayList();

		public void Add(TableCell cell)
		{
			cell.Parent = this;
			Cells.Add(cell);
		}

		/// <summary>
		/// Items that are not TableCells are ignored.
		/// </summary>
		public void Add(DocumentItem item)
		{
			if (item is TableCell)
			{
				Add(item as TableCell);
			}
		}

		/// <summary>
		/// Cells sit side by side, so their ranges are summed.
		/// </summary>
		public override LengthRange GetWidth()
		{
			LengthRange range = new LengthRange(0);
			foreach (TableCell cell in Cells)
			{
				range += cell.GetWidth();
			}
			return range;
		}

		public ParagraphStyle Style
		{
			get
			{
				return style==null ? Parent.Styles.ParagraphStyle : style;
			}
			set
			{
				style = value;
			}
		}

		public ParagraphStyle OwnStyle
		{
			get
			{
				return style==null ? style = new ParagraphStyle() : style;
			}
		}

		public override ItemStyle ItemStyle
		{
			get
			{
				return Style;
			}
		}

		/// <summary>
		/// Each cell is a Box, so this also flushes each cell's pending paragraph.
		/// </summary>
		public override void PrepairLayout(LayoutBuilder builder)
		{
			foreach (TableCell item in Cells)
			{
				item.PrepairLayout(builder);
			}
		}
	}
	#endregion
}
