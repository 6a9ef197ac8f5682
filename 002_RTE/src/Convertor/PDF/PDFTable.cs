/*
 * Lays out a table whose rows are text lines and whose cells are sub-rectangles that may span
 * several columns (ShowCol) or several rows (ShowRow). AdjustWidth walks the logical columns from
 * left to right. For each column it takes a width from a cell's original width or from the widest
 * content, resizes the cells that end there and places the cells that start there at a running x
 * offset. Any width left over in the first row goes to the last auto-sized column, and
 * row-spanning cells are reconciled last. Private helpers map a logical column to a cell index and
 * test whether that cell starts or ends there.
 */
namespace RTE.Convertor.PDF
{
    public class PDFTable : PDFRect
    {
        /// <summary>
        /// Number of logical columns; it sizes the per-column arrays in AdjustWidth and must be set
        /// before that call.
        /// </summary>
        private int colcount = 0;

        public PDFTable(PDFDocument doc, int width, int left):base(doc, width, left)
        {
        }

        public int ColCount
        {
            get { return colcount; }
            set { colcount = value; }
        }

        public void AdjustWidth(int padding)
        {
            int width = Width - Rect.LeftBorder.Margin - Rect.RightBorder.Margin;

            if (Rect.OrginWidth != -1)
                width = Rect.OrginWidth;

            // colwidths holds each column's width, and defaultflags marks columns sized from
            // content rather than from a cell's original width.
            int[] colwidths = new int[colcount];
            bool[] defaultflags = new bool[colcount];

            // Running left offset of the current column, which becomes each starting cell's Left.
            int x = 0;

            int i = 0, j;

            for (int col = 0; col < colcount; col++)
            {
                defaultflags[col] = true;

                for (i = 0; i < Count; i++)
                {
                    int rectIndex = GetRectIndex(this[i], col);
                    if (rectIndex == -1)
                        continue;

                    // A fixed original width wins over content, and the break means only the first
                    // such row in order counts.
                    if (this[i].SubRect(rectIndex).Rect.OrginWidth != -1)
                    {
                        colwidths[col] = this[i].SubRect(rectIndex).Rect.OrginWidth;
                        defaultflags[col] = false;
                        break;
                    }
                    else
                    {
                        int tempWidth = this[i].SubRect(rectIndex).ContentWidth;
                        if (tempWidth > colwidths[col])
                        {
                            // A spanning cell only adds width to its last column, after
                            // subtracting the widths its earlier columns already got. For example,
                            // content 150 over columns of 60 and 0 makes the second one 90. No
                            // padding is added in this case.
                            if (this[i].SubRect(rectIndex).ShowCol > 1)
                            {
                                if (RectInLastCol(this[i], col, rectIndex))
                                {
                                    int widthTillNow = 0;
                                    for (int j2 = col - this[i].SubRect(rectIndex).ShowCol + 1; j2 < col; j2++)
                                        widthTillNow += colwidths[j2];

                                    if ((tempWidth - widthTillNow) > colwidths[col])
                                        colwidths[col] = tempWidth - widthTillNow;
                                }
                            }
                            else
                            {
                                // Padding is added only for single-column cells.
                                colwidths[col] = this[i].SubRect(rectIndex).ContentWidth + padding;
                            }
                        }    
                    }
                }

                // Cells ending in an auto-sized column are resized to the summed widths of the
                // columns they span. Cells in fixed columns keep their width.
                if (defaultflags[col])
                {
                    for (i = 0; i < Count; i++)
                    {
                        int rectIndex = GetRectIndex(this[i], col);
                        if (rectIndex == -1)
                            continue;

                        if (RectInLastCol(this[i], col, rectIndex))
                        {
                            int widthTillNow = 0;
                            for (int j2 = col - this[i].SubRect(rectIndex).ShowCol + 1; j2 <= col; j2++)
                                widthTillNow += colwidths[j2];

                            if (this[i].SubRect(rectIndex).Width != widthTillNow)
                            {
                                this[i].SubRect(rectIndex).AdjustContentWidth(widthTillNow);
                            }
                            else
                            {
                                // The cell already has the right width, so it is only finalised.
                                this[i].SubRect(rectIndex).Finished();
                            }
                        }

                        if (RectInFirstCol(this[i], col, rectIndex))
                            this[i].SubRect(rectIndex).Left = x;
                    }
                }
                else
                {
                    for (i = 0; i < Count; i++)
                    {
                        int rectIndex = GetRectIndex(this[i], col);
                        if (rectIndex == -1)
                            continue;

                        if (RectInFirstCol(this[i], col, rectIndex))
                            this[i].SubRect(rectIndex).Left = x;
                    }
                }

                // Columns must be processed left to right, because spanning cells read the final
                // widths of earlier columns.
                x += colwidths[col];
            }
                        
            // Width left over in the first row's current width goes to the last auto-sized column.
            int fullWidth = this[0].CurrWidth;
            if (fullWidth - x > 0)
            {
                int leftWidth = fullWidth - x;
                int lastCol = -1;
                // If no column is auto-sized, lastCol stays -1, GetRectIndex returns -1 for every
                // row and no cell is widened.
                for (int col = colcount - 1; col >= 0; col--)
                {
                    if (defaultflags[col])
                    {
                        lastCol = col;
                        break;
                    }
                }

                for (i = 0; i < Count; i++)
                {
                    int rectIndex = GetRectIndex(this[i], lastCol);
                    if (rectIndex == -1)
                        continue;

                    int maxHeight = 0;

                    this[i].SubRect(rectIndex).AdjustContentWidth(this[i].SubRect(rectIndex).Width + leftWidth);
                    // Cells to the right of the widened one shift by the same amount.
                    for (j = rectIndex + 1; j < this[i].SubCount; j++)
                    {
                        this[i].SubRect(j).Left += leftWidth;
                    }

                    for (j = 0; j < this[i].SubCount; j++)
                    {
                        // Row-spanning cells are left out of the row height here, because the next
                        // pass handles them.
                        if (this[i].SubRect(j).Height > maxHeight && this[i].SubRect(j).ShowRow <= 1)
                            maxHeight = this[i].SubRect(j).Height;
                    }

                    this[i].LineHeight = maxHeight;
                    this[i].AdjustRectHeight();
                }
            }

            // A cell spanning several rows is stretched to their combined height, or the last
            // spanned row grows when the cell is taller.
            for (i = 0; i < Count; i++)
            {
                for (j = 0; j < this[i].SubCount; j++)
                {
                    PDFRect rect = this[i].SubRect(j); 
                    if (rect != null && rect.ShowRow > 1)
                    {
                        int rowTill = rect.ShowRow;
                        int hTill = rect.Height;
                        int tempH = 0;
                        for (int j2 = i; j2 < Count && rowTill > 0; j2++)
                        {
                            tempH += this[j2].LineHeight;
                            rowTill--;
                        }

                        if (tempH >= hTill)
                        {
                            rect.Height = tempH;
                        }
                        else
                        {
                            // The last spanned row grows by the shortfall less 3. For example, a
                            // cell of 100 over rows of 30 and 40 adds 27. A span past the table's
                            // end grows its last row.
                            this[System.Math.Min(i + rect.ShowRow, Count) - 1].LineHeight += hTill - tempH - 3;
                            this[System.Math.Min(i + rect.ShowRow, Count) - 1].AdjustRectHeight();
                        }
                    }
                }
            }

        }

        /// <summary>
        /// Maps logical column index to a sub-rect index by summing spans, skipping null cells.
        /// With spans 2, 1, 3, columns 0-1 give 0, column 2 gives 1, columns 3-5 give 2 and column
        /// 6 gives -1.
        /// </summary>
        private int GetRectIndex(PDFTextLine line, int index)
        {
            int start = 0;
            for (int i = 0; i < line.SubCount; i++)
            {
                if (line.SubRect(i) == null)
                    continue;

                if (line.SubRect(i).ShowCol + start - 1 >= index && index >= start)
                {
                    return i;
                }

                start += line.SubRect(i).ShowCol;
            }

            return -1;
        }

        /// <summary>
        /// Here index is the logical column and col is the sub-rect index. The result is true when
        /// index is the cell's last column; with spans 2 and 3, sub-rect 1 ends at column 4.
        /// </summary>
        private bool RectInLastCol(PDFTextLine line, int index, int col)
        {
            int colTill = 0;
            for (int i = 0; i < col; i++)
            {
                colTill += line.SubRect(i).ShowCol;

            }

            return colTill + line.SubRect(col).ShowCol - index == 1;
        }

        /// <summary>
        /// True when logical column index is the first column covered by sub-rect col, found by
        /// summing the spans before it.
        /// </summary>
        private bool RectInFirstCol(PDFTextLine line, int index, int col)
        {
            int colTill = 0;
            for (int i = 0; i < col; i++)
            {
                colTill += line.SubRect(i).ShowCol;

            }

            return index == colTill;
        }
    }
}
