/*
 * Holds the value types for PDF output (a colored line box and a content fragment) and a column
 * collection that walks one table row at a time with a cursor. First places the cursor, Next moves
 * it across column spans, and CurreWidth gives the width to the left of the cursor. After a row,
 * DecRowHeight and DecSpans carry row-spanning cells into the next row. DecRowHeight reads RowSpan
 * through MaxHeight, so its result depends on whether DecSpans ran first.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Collections;

namespace RTE.Convertor.PDF {
    #region Struct

    public struct LineStyle {
        public float Left;
        public float Top;
        public float Width;
        public float Height;
        public PDFColor LineColor;

        public LineStyle(float left, float top, float width, float height, System.Drawing.Color color) {
            this.Left = left;
            this.Top = top;
            this.Width = width;
            this.Height = height;
            // Color channels are bytes, so each PDFColor component is 0–255.
            this.LineColor = new PDFColor((uint)color.R, (uint)color.G, (uint)color.B);
        }
    }

    public struct PDFSubText {
        public object Content;
        public object Style;
        public ContentType Type;
        public int Width;
        public object LinkObject;
        public object ImageObject;

        public PDFSubText(object content, int width, object style, ContentType type, object link) {
            this.Content = content;
            this.Width = width;
            this.Type = type;
            this.Width = width;
            this.LinkObject = link;
            this.Style = style;
            this.ImageObject = null;
        }
    }

    #endregion

    #region Class

    public class TableCols : System.Collections.CollectionBase {
        RectStyle tableRect;
        RectStyle rowRect;
        int curreColIndex = 0;

        public TableCols() {
            tableRect = new RectStyle();
            rowRect = new RectStyle();
        }

        /// <summary>
        /// Reads outside the range return null instead of throwing, but the setter does not check
        /// the index.
        /// </summary>
        public TableCol this[int index] {
            get {
                if (index < 0 || index >= this.Count) {
                    return null;
                }
                else {
                    return (TableCol)List[index];
                }
            }

            set {
                List[index] = value;
            }
        }

        public int Add(TableCol col) {
            List.Add(col);
            return this.Count - 1;
        }

        /// <summary>
        /// Adds up the positive widths of the columns before the cursor. For example, widths 100,
        /// -1 and 50 with the cursor at 3 give 150.
        /// </summary>
        public int CurreWidth {
            get {
                int w = 0;
                for (int i = 0; i < curreColIndex; i++) {
                    if (this[i].Rect.Width > 0)
                        w += this[i].Rect.Width;
                }
                return w;
            }
        }

        /// <summary>
        /// Without force, the cursor lands on the first column not covered by an earlier row span.
        /// If no column qualifies, it stays at 0.
        /// </summary>
        public void First(bool force) {
            curreColIndex = 0;

            if (!force) {
                for (int i = 0; i < this.Count; i++) {
                    if (this[i].RowSpan == 1 || this[i].RowSpan > 1 && !this[i].IsUsed) {
                        curreColIndex = i;
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// For example, with ColSpan 2 at index 1 among 4 columns, the cursor moves to 3. The
        /// cursor then skips used spanning cells. If it runs past the last column, the indexer
        /// returns null, and the catch ends the loop.
        /// </summary>
        public void Next() {
            int colSpan = this[curreColIndex].ColSpan;
            curreColIndex += colSpan;

            if (!(curreColIndex < this.Count))
                curreColIndex = this.Count - 1;

            try {
                while (this[curreColIndex].RowSpan > 1 && this[curreColIndex].IsUsed) {
                    curreColIndex++;
                }
            }
            catch { }
        }

        public TableCol CurreCol {
            get {
                return this[curreColIndex];
            }
        }

        public RectStyle TableRect {
            get { return tableRect; }
        }

        public RectStyle RowRect {
            get { return rowRect; }
        }

        /// <summary>
        /// Row height is the tallest single-row cell, or a used cell with RowSpan 2, which is in
        /// its last row. Heights of 20 (span 1) and 40 (span 3) give 20.
        /// </summary>
        public int MaxHeight {
            get {
                int mh = 0;
                for (int i = 0; i < this.Count; i++) {
                    if (this[i].Rect.Height > mh && (this[i].RowSpan <= 1 ||
                        this[i].Rect.Height > mh && this[i].RowSpan == 2 && this[i].IsUsed))
                        mh = this[i].Rect.Height;
                }
                return mh;
            }
        }

        /// <summary>
        /// Each row span shrinks by one, and column spans go back to 1.
        /// </summary>
        public void DecSpans() {
            for (int i = 0; i < this.Count; i++) {
                if (this[i].RowSpan > 1)
                    this[i].RowSpan--;

                if (this[i].ColSpan > 1)
                    this[i].ColSpan = 1;
            }
        }

        /// <summary>
        /// Spanning cells keep the height left after this row; for example, 50 minus a row height
        /// of 20 leaves 30. Other cells end at 0.
        /// </summary>
        public void DecRowHeight() {
            int mh = MaxHeight;

            for (int i = 0; i < this.Count; i++) {
                if (this[i].RowSpan > 1)
                    this[i].Rect.Height -= mh;
                else
                    this[i].Rect.Height = -1;

                if (this[i].Rect.Height < 0) {
                    this[i].Rect.Height = 0;
                }
            }
        }

        public int IndexOf(TableCol col) {
            return List.IndexOf(col);
        }
    }

    #endregion
}
