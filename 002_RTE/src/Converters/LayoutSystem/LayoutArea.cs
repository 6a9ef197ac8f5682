/*
 * Lays out a document tree as nested rectangular areas. Each LayoutArea has a cursor, an
 * OuterBound in its parent's coordinates, an InnerBound in its own coordinates, and an Items list
 * holding drawable page items and child areas. Layout sends each document item to the paragraph,
 * box, list, table, picture or page-break routine. Those routines create child areas, which add
 * themselves to the parent's Items when constructed, fill them, and then move the parent's cursor
 * down for block content or across for inline content. Inline-row state (the previous-box-inline
 * flag, row height and horizontal range) is shared by every area through LayoutGlobal, so the
 * order of calls matters. Flat then walks the tree, adds each area's offset, and returns
 * positioned page items as one list.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Text;
using RTE.Converters.CodeLib;
using System.Web;


namespace RTE.Converters.LayoutSystem
{
    internal class LayoutArea : LayoutAreaItem
    {
        /// <summary>
        /// Child constructors that take padding start it at InnerBound's top-left. Xpos, Ypos and
        /// AvailableSpace read it, and every layout routine moves it forward.
        /// </summary>
        protected PointF cursor;    // written into. The  located position in containner refer to the LeftBorder and TopBorder.
        /// <summary>
        /// Content region in the area's own coordinates. It starts at 0,0 or is inset by padding
        /// and border, and becomes a TowerBound when floating items split it into bands.
        /// </summary>
        protected IBound InnerBound;    // read only.
        /// <summary>
        /// Placement in the parent's coordinate space. Flat adds its Left and Top to every
        /// descendant, and MoveLocation or HandleAlignment shift it to move the whole subtree.
        /// </summary>
        public Bound OuterBound;    // written for fractional changing.

        // properties in referring to the outer bound.
        protected LayoutArea Parent;
        /// <summary>
        /// Assigned only by the root constructor; NewPage reads it from the topmost ancestor.
        /// </summary>
        protected float pageHeight;
        /// <summary>
        /// Every child constructor copies this from its parent, so the root's value governs the
        /// whole tree; when true, PageBreak items do nothing.
        /// </summary>
        internal bool IgnorePageBreak;

        /// <summary>
        /// Lays the paragraph out through a ParagraphLines helper placed inside the paragraph's
        /// margin and padding. Floating items go first, then text, line breaks and pictures, then
        /// alignment of each line area, an optional background rectangle, and finally the cursor
        /// advance: down in normal flow, across when an inline row is open. margin is only passed
        /// on to the floating items' layout.
        /// </summary>
        public void LayoutParagraph(Paragraph paragraph, ref float margin)
        {
            // Saved so the background rectangle for a "p" tag can be inserted ahead of anything
            // this call adds to Items.
            int index = Items.Count;
            // A tagged paragraph after an inline box closes that inline row: the cursor drops by
            // the row's tallest height and the inline flag is cleared.
            if (LayoutGlobal.PrevBoxInline == true && paragraph.Tag!=null)
            {
                LayoutGlobal.PrevBoxInline = false;
                Ypos += LayoutGlobal.LastHeight;
                LayoutGlobal.LastHeight = 0;
            }

            // Left and right edges are inset by margin plus padding on each side, and the top by
            // margin plus top padding. Example: Xpos 0, margin 10 and padding 5 on both sides,
            // RightBorder 400 gives lines from 15 to 385.
            ParagraphLines paraLines = new ParagraphLines(this, // parent
                Xpos + paragraph.Style.Margin.Left + paragraph.Style.Padding.Left,
                RightBorder - paragraph.Style.Margin.Right - paragraph.Style.Padding.Right,
                Ypos + paragraph.Style.Margin.Top + paragraph.Style.Padding.Top,
                paragraph.Style.LineHeight);

            // The first-line indent is applied by pushing the line cursor right before any item is
            // placed.
            paraLines.AdvanceHorizontal(paragraph.Style.FirstLineIndent);
            paraLines.LineSpacing = paragraph.Style.LineSpacing;

            // Floats are placed in a first pass, and each one records the band beside it where the
            // remaining content may flow.
            ArrayList floatingBounds = new ArrayList();
            foreach (ParagraphItem item in paragraph.Items)
            {
                if ((item.ItemStyle != null) && (item.ItemStyle.Float != Floating.None))
                {
                    // The band's top is the line cursor before the float is laid out and its
                    // bottom is the cursor after, so the band covers the float's height.
                    Bound floatingBound = new Bound();
                    floatingBound.Top = paraLines.Ypos;

                    // Floating from 
                    switch (item.ItemStyle.Float)
                    {
                        // A left float fixes the band's right edge at the inner right edge; the
                        // left edge is filled in after layout with the float's width.
                        case Floating.Left:
                            item.ItemStyle.Align = Alignment.Left;  // can be someting when the left messed with the bounds.
                            floatingBound.Right = paraLines.InnerBound.Right;
                            break;
                        // A right float fixes the band's left edge; the right edge becomes the
                        // inner width minus the float's width, e.g. 300 - 80 = 220.
                        case Floating.Right:
                            item.ItemStyle.Align = Alignment.Right;
                            floatingBound.Left = paraLines.InnerBound.Left;
                            break;
                    }

                    // The float is laid out like any other item, and its Bound is read right
                    // afterward to size the band.
                    paraLines.Layout(item, ref margin);

                    switch (item.ItemStyle.Float)
                    {
                        case Floating.Left:
                            floatingBound.Left = item.Bound.Width;
                            break;
                        case Floating.Right:
                            floatingBound.Right = paraLines.InnerBound.Width - item.Bound.Width;
                            break;
                    }

                    floatingBound.Bottom = paraLines.Ypos;
                    floatingBounds.Add(floatingBound);
                }
            }

            // A final band spans the full inner width from the current Y down without limit. A
            // TowerBound built from all the bands becomes the inner bound, so later lines are
            // narrowed beside the floats.
            if (floatingBounds.Count > 0)
            {
                floatingBounds.Add(new Bound(paraLines.InnerBound.Left, paraLines.InnerBound.Right, paraLines.Ypos, float.MaxValue));
                paraLines.InnerBound = new TowerBound(paraLines, floatingBounds);
                // The outer bottom grows by the Y reached after the floats.
                paraLines.OuterBound.Bottom += paraLines.Ypos;
                // Flow restarts at the top-left of the first band, beside the first float rather
                // than below it.
                Bound newCursor = (Bound)floatingBounds[0];
                paraLines.cursor.X = newCursor.Left;
                paraLines.cursor.Y = newCursor.Top;
            }

            // for each in item in document.
            foreach (object obj in paragraph.Items)
            {
                ParagraphItem item = (ParagraphItem)obj;

                // Floats were handled in the first pass; skipping them here keeps them from being
                // laid out twice.
                if ((item.ItemStyle != null) && (item.ItemStyle.Float != Floating.None))
                    continue; // floating item is already processed.

                if (item is PlainText)
                {
                    PlainText plainText = (PlainText)item;
                    // GetWords may replace the font through ref. The returned font is used only to
                    // measure widths; emitted Text items take the style's font.
                    Font mfont = paragraph.Style.Font;
                    string[] words = StringHelper.GetWords(plainText.Chars, ref mfont);
                    LayoutText(words, (ItemStyle)paragraph.Style, paraLines, mfont);
                }
                else if (item is RichText)
                {
                    RichText richText = (RichText)item;

                    // Rich text is measured with its own font, and its style and link come from
                    // its ItemStyle and link fields.
                    Font mfont = richText.OwnStyle.Font;
                    string[] words = StringHelper.GetWords(richText.Chars, ref mfont);
                    LayoutText(words, richText.ItemStyle, paraLines, richText.LinkSource, richText.LinkTarget, mfont);
                }
                else if (item is LineBreak)
                {
                    // A line break ends the current line without emitting any text.
                    paraLines.NewLine();
                }
                else if (item is Picture)
                {
                    Picture pic = (Picture)item;
                    // A picture inside a paragraph flows through the lines as a page item, unlike
                    // a block picture, which LayoutPicture places directly at the cursor.
                    paraLines.Layout((PageItem)MakeImage(pic));
                }
            }

            // End closes the last open line. Only then is each LayoutArea enumerated from the
            // lines aligned within this area's inner bound using the paragraph alignment.
            paraLines.End();
            foreach (LayoutArea area in paraLines)
                this.HandleAlignment(paragraph.Style.Align, area);

            // The paragraph keeps its lines' outer bound; Layout reads its width for the inline
            // horizontal range.
            paragraph.Bound = paraLines.OuterBound;

            // Only paragraphs tagged "p" get a fill and border rectangle. It runs from the
            // margin-inset left to RightBorder minus the right margin, and its height is the
            // lines' bottom plus bottom padding.
            if (paragraph.Tag != null && paragraph.Tag == "p")
            {
                Rect rect = new Rect(
                    new PointF(Xpos + paragraph.Style.Margin.Left, Ypos + paragraph.Style.Margin.Top),
                    RightBorder - paragraph.Style.Margin.Right - Xpos - paragraph.Style.Margin.Left,
                    paraLines.OuterBound.Bottom + paragraph.Style.Padding.Bottom,
                    paragraph.Style.FillColor,
                    paragraph.Style.Border);
                // Inserting at the saved index instead of appending keeps the rectangle ahead of
                // the paragraph's content in Items, so Flat emits it first.
                Items.Insert(index, rect);    // for fill
            }

            // Normal flow moves the cursor down by the lines' bottom, twice the bottom margin, and
            // the bottom padding, then clears the row height. Example: bottom 40, margin 6,
            // padding 2 gives Ypos += 54.
            if (LayoutGlobal.PrevBoxInline == false)
            {
                Ypos += paraLines.OuterBound.Bottom + paragraph.Style.Margin.Bottom*2 + paragraph.Style.Padding.Bottom;
                LayoutGlobal.LastHeight = 0; 
            }
            else
            {
                // Inside an inline row the cursor moves right by the lines' right edge plus
                // horizontal margins and padding, and the row height keeps the tallest value seen
                // so far.
                Xpos += paraLines.OuterBound.Right + paragraph.Style.Margin.Left + paragraph.Style.Margin.Right + paragraph.Style.Padding.Left + paragraph.Style.Padding.Right;
                LayoutGlobal.LastHeight = Math.Max(LayoutGlobal.LastHeight, paraLines.OuterBound.Bottom + paragraph.Style.Margin.Bottom*2 + paragraph.Style.Padding.Bottom);
            }
        }

        /// <summary>
        /// Resolves the font and color of a rich-text run from its attribute map, starting from the
        /// paragraph style. A "font" entry replaces the base font. The "bold", "italic" and
        /// "underline" keys are OR-ed into its style by presence alone, "size" overrides the size,
        /// and "color" overrides the color. Values are cast directly, so each entry must hold the
        /// matching type.
        /// </summary>
        static void CheckRichTextAttribute(Paragraph paragraph, RichText richText, out Font font, out Color fontColor)
        {
            font = paragraph.Style.Font;

            if (richText.Attributes.ContainsKey("font"))
            {
                font = (Font)richText.Attributes["font"];
            }

            FontStyle fontStyle = font.Style;
            if (richText.Attributes.ContainsKey("bold"))
            {
                fontStyle |= FontStyle.Bold;
            }
            if (richText.Attributes.ContainsKey("italic"))
            {
                fontStyle |= FontStyle.Italic;
            }
            if (richText.Attributes.ContainsKey("underline"))
            {
                fontStyle |= FontStyle.Underline;
            }

            float fontSize = font.Size;
            if (richText.Attributes.ContainsKey("size"))
            {
                fontSize = (float)richText.Attributes["size"];
            }

            // A new Font is created only when the style or size actually changed, so an unmodified
            // run keeps the original font instance.
            if (fontStyle != font.Style || fontSize != font.Size)
            {
                    font = new Font(font.FontFamily, fontSize, fontStyle);
            }

            fontColor = paragraph.Style.FontColor;
            if (richText.Attributes.ContainsKey("color"))
            {
                fontColor = (Color)richText.Attributes["color"];
            }
        }

        /// <summary>
        /// Fills lines greedily. Words are joined into a buffer, which is measured after each
        /// addition; when it outgrows AvailableSpace, the text before the last word is emitted as
        /// one Text item and that word starts a new buffer. Example: with 100 available, "aa bb"
        /// measures 60 and "aa bb cc" 110, so "aa bb" is emitted and "cc" carries on. A first word
        /// is never measured, so a word wider than the space is still emitted alone; an empty array
        /// emits nothing.
        /// </summary>
        void LayoutText(string[] words, ItemStyle style, ParagraphLines paraLines, Font mfont)
        {
            Font font = style.Font;
            StringBuilder buffer = new StringBuilder();
            float textWidth = 0;
            foreach (string word in words)
            {
                if (buffer.Length == 0)
                {
                    buffer.Append(word);
                    continue;
                }
                int endIndex = buffer.Length;
                // Words are joined with a space, except for the one font family compared here,
                // whose words are joined with no separator.
                if (mfont.FontFamily.Name!="宋体") buffer.Append(' ');
                buffer.Append(word);
                
                textWidth = GraphicsTool.MeasureString(buffer.ToString(), mfont).Width;
                if (textWidth > paraLines.AvailableSpace)
                {
                    // Cutting back to the saved length removes the separator and the word that
                    // caused the overflow.
                    buffer.Length = endIndex;

                    Text text = new Text();
                    text.Chars = buffer.ToString();
                    text.Font = font;
                    text.Color = style.FontColor;
                    // Location.Y is preset to the style's vertical shift before the text is handed
                    // to the lines.
                    text.Location.Y = style.VerticalShift;

                    paraLines.Layout(text);

                    buffer.Length = 0;
                    buffer.Append(word);
                }
            }

            // Whatever remains after the last word is flushed as a final Text item.
            if (buffer.Length > 0)
            {
                Text text = new Text();
                text.Chars = buffer.ToString();
                text.Font = font;
                text.Color = style.FontColor;
                text.Location.Y = style.VerticalShift;
                paraLines.Layout(text);
            }
        }

        /// <summary>
        /// Same greedy filling as the other overload, but each emitted Text is passed to the lines
        /// along with the run's link source and target.
        /// </summary>
        void LayoutText(string[] words, ItemStyle style, ParagraphLines paraLines, string linksource, string linktarget, Font mfont)
        {
            Font font = style.Font;
            StringBuilder buffer = new StringBuilder();
            float textWidth = 0;
            foreach (string word in words)
            {
                if (buffer.Length == 0)
                {
                    buffer.Append(word);
                    continue;
                }

                int endIndex = buffer.Length;
                // Same separator rule as the other overload: no space for the one font family
                // compared here.
                if (mfont.FontFamily.Name != "宋体") buffer.Append(' ');
                buffer.Append(word);

                textWidth = GraphicsTool.MeasureString(buffer.ToString(), mfont).Width;
                if (textWidth > paraLines.AvailableSpace)
                {
                    buffer.Length = endIndex;

                    Text text = new Text();
                    text.Chars = buffer.ToString();
                    text.Font = font;
                    text.Color = style.FontColor;
                    text.Location.Y = style.VerticalShift;

                    paraLines.Layout(text, linksource, linktarget);

                    buffer.Length = 0;
                    buffer.Append(word);
                }
            }

            if (buffer.Length > 0)
            {
                Text text = new Text();
                text.Chars = buffer.ToString();
                text.Font = font;
                text.Color = style.FontColor;
                text.Location.Y = style.VerticalShift;
                paraLines.Layout(text, linksource, linktarget);
            }
        }


        public PointF Cursor
        {
            get
            {
                return this.cursor;
            }
            set
            {
                cursor = value;
            }
        }

        /// <summary>
        /// Children in insertion order, both page items and child areas. Child constructors append
        /// themselves here, and Flat emits entries in this order.
        /// </summary>
        public ArrayList Items;

        /// <summary>
        /// Reports the outer bound, in the parent's coordinates, as a RectangleF.
        /// </summary>
        public override RectangleF Bound
        {
            get
            {
                return new RectangleF(OuterBound.Left, OuterBound.Top, OuterBound.Width, OuterBound.Height);
            }
        }
        float _lastx = 0;

        /// <summary>
        /// Root area spanning leftBorder to rightBorder. Its inner bound is in local coordinates
        /// starting at 0, the cursor starts at 0,0, and it has no Parent; pageheight is kept for
        /// NewPage.
        /// </summary>
        public LayoutArea(float leftBorder, float rightBorder, float pageheight)
        {
            this.OuterBound = new Bound(leftBorder, rightBorder, 0, pageHeight);
            this.InnerBound = new Bound(0, OuterBound.Width, 0, OuterBound.Height);
            this.pageHeight = pageheight;
            this.Items = new ArrayList();
            this.cursor = new PointF(0, 0);
        }


        /// <summary>
        /// Child area without padding. It registers itself in the parent's Items, inherits
        /// IgnorePageBreak, and starts with a zero bottom that callers grow once the content is
        /// known.
        /// </summary>
        public LayoutArea(LayoutArea baseArea, float leftBorder, float rightBorder, float topBorder)
        {
            this.Parent = baseArea;
            this.IgnorePageBreak = baseArea.IgnorePageBreak;
            baseArea.Items.Add(this);
            this.OuterBound = new Bound(leftBorder, rightBorder, topBorder, 0);
            this.InnerBound = new Bound(0, OuterBound.Width, 0, OuterBound.Height);
            this.Items = new ArrayList();
            this.cursor = new PointF(0, 0);
        }


        /// <summary>
        /// Like the plain child constructor, but the inner bound is inset by padding and the cursor
        /// starts at its top-left, so content begins inside the padding.
        /// </summary>
        public LayoutArea(LayoutArea baseArea, float leftBorder, float rightBorder, float topBorder, Padding padding)
        {
            this.Parent = baseArea;
            this.IgnorePageBreak = baseArea.IgnorePageBreak;
            baseArea.Items.Add(this);
            this.OuterBound = new Bound(leftBorder, rightBorder, topBorder, 0);
            this.InnerBound = new Bound(OuterBound, padding);
            this.cursor = new PointF(InnerBound.Left, InnerBound.Top);
            this.Items = new ArrayList();
        }


        /// <summary>
        /// Same as the padding constructor, with the inset also covering the border width.
        /// </summary>
        public LayoutArea(LayoutArea baseArea, float leftBorder, float rightBorder, float topBorder, Border border, Padding padding)
        {
            this.Parent = baseArea;
            this.IgnorePageBreak = baseArea.IgnorePageBreak;
            baseArea.Items.Add(this);
            this.OuterBound = new Bound(leftBorder, rightBorder, topBorder, 0);
            this.InnerBound = new Bound(OuterBound, border, padding);
            this.cursor = new PointF(InnerBound.Left, InnerBound.Top);
            this.Items = new ArrayList();
        }


        /// <summary>
        /// Turns the area tree into a flat list in absolute coordinates. Each page item is moved in
        /// place by its ancestors' accumulated offset plus this area's outer Left and Top, and
        /// child areas recurse with that offset. Example: an area at Left 50 inside a root at Left
        /// 20 is called with 20, so its items shift by 70. Items of any other type are dropped.
        /// </summary>
        public ArrayList Flat(float displaceX, float displaceY)
        {
            ArrayList list = new ArrayList();
            float Xbase = displaceX + OuterBound.Left;
            float Ybase = displaceY + OuterBound.Top;

            foreach (object obj in Items)
            {
                LayoutAreaItem item = (LayoutAreaItem)obj;
                if (item is PageItem)
                {
                    item.MoveLocation(Xbase, Ybase);
                    list.Add(item as PageItem);
                }
                else if (item is LayoutArea)
                {
                    list.AddRange((item as LayoutArea).Flat(Xbase, Ybase));
                }
            }
            return list;
        }

        /// <summary>
        /// Dispatches one document item by type and keeps LayoutGlobal.LastXRange in step.
        /// Paragraphs and pictures add their width to the running horizontal range; lists, tables
        /// and page breaks reset it to 0; boxes manage it inside LayoutBox. Items of other types
        /// are ignored.
        /// </summary>
        public void Layout(DocumentItem item, ref float margin)
        {
            if (item is Paragraph)
            {
                LayoutParagraph((Paragraph)item, ref margin);
                LayoutGlobal.LastXRange += ((Paragraph)item).Bound.Width;
            }
            else if (item is Box)
            {
                LayoutBox((Box)item, ref margin);
            }
            else if (item is List)
            {
                LayoutList((List)item, ref margin);
                LayoutGlobal.LastXRange = 0;
            }
            else if (item is Table)
            {
                LayoutTable((Table)item, ref margin);
                LayoutGlobal.LastXRange = 0;
            }
            else if (item is Picture)
            {
                LayoutPicture((Picture)item, ref margin);
                LayoutGlobal.LastXRange += ((Picture)item).Width;
            }
            else if (item is PageBreak)
            {
                // A page break moves the cursor to the next page boundary unless page breaks are
                // ignored for this tree.
                if (IgnorePageBreak == false) NewPage();
                LayoutGlobal.LastXRange = 0;
            }
        }

        /// <summary>
        /// Lays a box out in a child area. It decides whether the box starts a new row or joins the
        /// open inline row, sizes its width, places floating children and then the rest, grows its
        /// height to fit, aligns it, and advances the cursor. margin brings in the previous
        /// sibling's bottom margin and returns this box's bottom margin.
        /// </summary>
        public void LayoutBox(Box box, ref float margin)
        {
            float desiredWidth = box.Style.Width;
            float desiredHeight = box.Style.Height;
            // Width left for content after the box's own horizontal padding and both border sides.
            float availableWidth = InnerBound.Width - box.Style.Padding.Left - box.Style.Padding.Right - box.Style.Border.Width * 2;

            // A block box, or an inline box that would pass availableWidth, closes any open inline
            // row by dropping the cursor by the row height, then resets the horizontal range.
            if (!box.OwnStyle.DisplayInline || (box.OwnStyle.DisplayInline && ((Xpos + desiredWidth) > availableWidth)))
            {
                if (LayoutGlobal.PrevBoxInline == true)
                {
                    Ypos += LayoutGlobal.LastHeight;
                    LayoutGlobal.LastHeight = 0;
                    LayoutGlobal.PrevBoxInline = false;
                }
                LayoutGlobal.LastXRange = 0;
            }
            else if (box.OwnStyle.DisplayInline)
            {
                LayoutGlobal.PrevBoxInline = true;
                // Inline boxes share one row, so Y is kept at the row's top rather than
                // advanced.
                Xpos += LayoutGlobal.LastXRange;
                // LastXRange now holds this box's right edge for the next inline sibling. Example:
                // Xpos 0, LastXRange 120 and width 80 give Xpos 120 and LastXRange 200.
                LayoutGlobal.LastXRange = Xpos + desiredWidth;
            }
            else if (box.OwnStyle.DisplayInline == false)
            {
                LayoutGlobal.PrevBoxInline = false;
                LayoutGlobal.LastXRange = 0;
            }

            // A zero, negative or too-wide width falls back to the full available width.
            if (desiredWidth <= 0 || desiredWidth > availableWidth)
            {
                desiredWidth = availableWidth;
            }
            float leftPosition = Xpos;
            // The gap above is the larger of the incoming margin and the box's top margin, so
            // adjacent margins collapse rather than add. Example: 10 coming in and a top margin of
            // 6 give 10.
            float topPosition = Ypos+ Math.Max(margin, box.Style.Margin.Top);
            // The right edge adds both paddings and both border widths to the content width.
            float rightPosition = leftPosition + desiredWidth + box.Style.Padding.Left + box.Style.Padding.Right + box.Style.Border.Width * 2;
            LayoutArea boxArea = new LayoutArea(this, leftPosition, rightPosition, topPosition, box.Style.Border, box.Style.Padding);
            // The rectangle's height is set after the content is measured. It is only added when a
            // border or a non-transparent fill would show.
            Rect rect = new Rect(new PointF(0,0), boxArea.OuterBound.Width, boxArea.OuterBound.Height, box.Style.FillColor, box.Style.Border);
            if (box.Style.Border.Width > 0 || box.Style.FillColor != Color.Transparent)
                boxArea.Items.Add(rect); // for fill
            // when we first layout the float item in a box. we did not know the outter bounds which has not been initialized.
            ArrayList floatingBounds = new ArrayList();

            // Same two-pass float handling as LayoutParagraph, applied to the box's own area.
            foreach (object obj in box.Items)
            {
                DocumentItem item = (DocumentItem)obj;
                if ((item.ItemStyle != null) && (item.ItemStyle.Float != Floating.None))
                {
                    Bound floatingBound = new Bound();
                    floatingBound.Top = boxArea.Ypos;

                    // Floating from 
                    switch (item.ItemStyle.Float)
                    {
                        case Floating.Left:
                            item.ItemStyle.Align = Alignment.Left;  // can be someting when the left messed with the bounds.
                            floatingBound.Right = boxArea.InnerBound.Right;
                            break;
                        case Floating.Right:
                            item.ItemStyle.Align = Alignment.Right;
                            floatingBound.Left = boxArea.InnerBound.Left;
                            break;
                    }

                    boxArea.Layout(item, ref margin);

                    switch (item.ItemStyle.Float)
                    {
                        case Floating.Left:
                            floatingBound.Left = item.Bound.Width;
                            break;
                        case Floating.Right:
                            floatingBound.Right = boxArea.InnerBound.Width - item.Bound.Width;
                            break;
                    }

                    floatingBound.Bottom = boxArea.Ypos;
                    floatingBounds.Add(floatingBound);
                }
            }

            if (floatingBounds.Count > 0)
            {
                floatingBounds.Add(new Bound(boxArea.InnerBound.Left, boxArea.InnerBound.Right, boxArea.Ypos, float.MaxValue));
                boxArea.InnerBound = new TowerBound(boxArea, floatingBounds);
                boxArea.OuterBound.Bottom += boxArea.Ypos;
                Bound newCursor = (Bound)floatingBounds[0];
                boxArea.cursor.X = newCursor.Left;
                boxArea.cursor.Y = newCursor.Top;
            }

            // Reset so the first non-floating child's top margin is not collapsed against the
            // margin from outside the box.
            margin = 0;

            foreach (object obj in box.Items)
            {
                DocumentItem item = (DocumentItem)obj;

                if ((item.ItemStyle != null) && (item.ItemStyle.Float != Floating.None))
                {
                    continue; // floating item is already processed.
                }

                // for height calc
                boxArea.Layout(item, ref margin);
            }

            // desired height also calc here, not before.
            float availableHeight = boxArea.Ypos + box.Style.Padding.Bottom + box.Style.Border.Width;
            // The box is at least as tall as its content plus bottom padding and one border width;
            // a larger explicit height is kept.
            if (desiredHeight < availableHeight)
            {
                desiredHeight = availableHeight;
            }

            // rect is the same object that may already be in boxArea.Items, so setting its height
            // here resizes the fill.
            rect.Height = desiredHeight;

            // The content bottom becomes the final cursor Y, and the outer bottom grows by the
            // chosen height.
            boxArea.InnerBound.Bottom = boxArea.Ypos;
            boxArea.OuterBound.Bottom += desiredHeight;
            // The box is aligned within this area's inner bound only after its size is final.
            this.HandleAlignment(box.Style.Align, boxArea);

            box.LayoutArea = boxArea;
            box.Bound = new Bound(boxArea.Bound);

            // A linked box gets a Link item covering the union of the bounds of everything in its
            // area.
            if (box.LinkSource != null)
            {
                Bound bounds = GetBound(boxArea.Items);
                boxArea.Items.Add(new RTE.Converters.LayoutSystem.Link(box.LinkSource, bounds));
            }

            // LastX records the X of the first box only; once it is non-zero, later boxes leave it
            // unchanged.
            LastX = (LastX == 0) ? Xpos : LastX;
            // An inline box moves the cursor right by its width and horizontal margins. A block
            // box moves it down by height, vertical margins and both borders, and clears the row
            // height unless an inline row is still open.
            if (box.OwnStyle.DisplayInline)
            {
                Xpos += desiredWidth + box.OwnStyle.Margin.Right + box.OwnStyle.Margin.Left;
            }
            else
            {
                Ypos += desiredHeight + box.OwnStyle.Margin.Top + box.OwnStyle.Margin.Bottom + box.OwnStyle.Border.Width * 2;
                if (!LayoutGlobal.PrevBoxInline) LayoutGlobal.LastHeight = 0;
            }

            // Returned so the next sibling can collapse its top margin against it.
            margin = box.Style.Margin.Bottom;
        }

        /// <summary>
        /// Returns the offset that places content inside container: centered or right-aligned
        /// horizontally, middle or bottom vertically. An axis gets zero when the content is not
        /// smaller or the alignment is left or top. Center wins over Right, and Middle over Bottom,
        /// when both flags are set. Example: container width 200 and content 120 with Center give X
        /// 40.
        /// </summary>
        public static PointF HandleAlignment(IBound container, IBound content, Alignment align)
        {
            float displaceX = 0, displaceY = 0;
            if (content.Width < container.Width)
            {
                if ((align & Alignment.Center) == Alignment.Center)
                {
                    displaceX = (container.Width - content.Width) / 2;
                }
                else if ((align & Alignment.Right) == Alignment.Right)
                {
                    displaceX = container.Width - content.Width;
                }
            }

            if (content.Height < container.Height)
            {
                if ((align & Alignment.Middle) == Alignment.Middle)
                {
                    displaceY = (container.Height - content.Height) / 2;
                }
                else if ((align & Alignment.Bottom) == Alignment.Bottom)
                {
                    displaceY = container.Height - content.Height;
                }
            }

            return new PointF(displaceX, displaceY);
        }

        /// <summary>
        /// Aligns a child area within this area's inner bound by moving its outer Left and Top; a
        /// zero offset leaves it untouched.
        /// </summary>
        public void HandleAlignment(Alignment align, LayoutArea boxArea)
        {
            PointF p = HandleAlignment(InnerBound, boxArea.OuterBound, align);
            if (!p.IsEmpty)
            {
                boxArea.OuterBound.Left += p.X;
                boxArea.OuterBound.Top += p.Y;
            }
        }

        /// <summary>
        /// Aligns a group of page items as one block within this area's outer bound: their union is
        /// measured first, then every item moves by the same offset.
        /// </summary>
        public void HandleAlignment(Alignment align, ArrayList pageItems)
        {
            Bound contentBound = GetBound(pageItems);

            PointF p = HandleAlignment(OuterBound, contentBound, align);

            if (!p.IsEmpty)
            {
                MoveLocations(pageItems, p.X, p.Y);
            }
        }

        /// <summary>
        /// Union of the items' bounds: starting from a copy of Bound.Empty, each edge takes the min
        /// or max over all items.
        /// </summary>
        private static Bound GetBound(ArrayList pageItems)
        {
            Bound bound = new Bound(RTE.Converters.LayoutSystem.Bound.Empty);
            foreach (object obj in pageItems)
            {
                LayoutAreaItem pageItem = (LayoutAreaItem)obj;

                RectangleF cb = pageItem.Bound;
                bound.Left = Math.Min(bound.Left, cb.Left);
                bound.Right = Math.Max(bound.Right, cb.Right);
                bound.Top = Math.Min(bound.Top, cb.Top);
                bound.Bottom = Math.Max(bound.Bottom, cb.Bottom);
            }
            return bound;
        }

        private static void MoveLocations(ArrayList pageItems, float displaceX, float displaceY)
        {
            foreach (object obj in pageItems)
            {
                LayoutAreaItem pageItem = (LayoutAreaItem)obj;

                pageItem.MoveLocation(displaceX, displaceY);
            }
        }

        /// <summary>
        /// Places a block picture at the cursor, aligns it on its own within the outer bound, and
        /// records the resulting bound on the picture. The cursor then moves down by the image
        /// height; X is not advanced and margin is not used.
        /// </summary>
        public void LayoutPicture(Picture pic, ref float margin)
        {
            Image image = MakeImage(pic);

            image.Location = this.cursor;
            Items.Add(image);

            ArrayList items = new ArrayList();
            items.Add(image);
            HandleAlignment(pic.Style.Align, items);

            pic.Bound = new Bound(image.Location.X, image.Location.X + image.Width, image.Location.Y, image.Location.Y + image.Height);

            cursor.Y += image.Height;
        }

        /// <summary>
        /// The source rectangle covers the whole of pic.Data from its origin, while Width and
        /// Height set the drawn size.
        /// </summary>
        public static Image MakeImage(Picture pic)
        {
            Image image = new Image();
            image.Data = pic.Data;
            image.Width = pic.Width;
            image.Height = pic.Height;
            image.SrcRect = new RectangleF(Point.Empty, pic.Data.Size);
            return image;
        }

        public void AdvanceHorizontal(float space)
        {
            cursor.X += space;
        }

        /// <summary>
        /// LayoutList uses this to add spacing between list items.
        /// </summary>
        public void AdvanceVertical(float space)
        {
            cursor.Y += space;
        }

        /// <summary>
        /// Finds the cursor's distance from the top of the whole layout by adding each ancestor's
        /// outer Top to Ypos. It then moves the cursor down to the next multiple of the root's page
        /// height and back to the inner left edge. Example: 1250 with pages of 1000 gives pageCount
        /// 2 and a move of 750. A cursor exactly on a boundary, including 0, does not move.
        /// </summary>
        public void NewPage()
        {
            float globalTop = Ypos;
            LayoutArea area = this;
            while (area.Parent != null)
            {
                area = area.Parent;
                globalTop += area.OuterBound.Top;
            }

            int pageCount = (int)Math.Ceiling(globalTop / area.pageHeight);

            cursor.X = InnerBound.Left;
            cursor.Y += (pageCount * area.pageHeight) - globalTop;
        }

        /// <summary>
        /// Width left on the current line. LayoutText wraps against it and LayoutTable sizes its
        /// columns from it.
        /// </summary>
        public float AvailableSpace
        {
            get { return InnerBound.Right - cursor.X; }
        }

        public float Xpos
        {
            get { return this.cursor.X; }
            set { cursor.X = value; }
        }

        public float Ypos
        {
            get { return this.cursor.Y; }
            set { cursor.Y = value; }
        }

        public float LeftBorder
        {
            get { return InnerBound.Left; }
        }

        public float RightBorder
        {
            get { return InnerBound.Right; }
        }

        public float Width
        {
            get { return OuterBound.Width; }
        }

        /// <summary>
        /// Written only by LayoutBox.
        /// </summary>
        public float LastX
        {
            get { return _lastx; }
            set { _lastx = value; }
        }

        /// <summary>
        /// Lays list items out in a child area whose left padding (font size plus symbol spacing)
        /// leaves a gutter for the leading symbol at X 0. Each item gets its symbol at its starting
        /// Y, is laid out with a shared margin, and is followed by ItemSpacing. Example: size 12
        /// and spacing 6 indent the content by 18.
        /// </summary>
        public void LayoutList(List list, ref float margin)
        {
            float leftPosition = Xpos;
            LayoutArea listArea = new LayoutArea(this, leftPosition, RightBorder, Ypos, new Padding(list.Style.Font.Size + list.Style.LeadingSymbolSpacing, 0, 0, 0));
            int index = 0;
            margin = 0f;
            foreach (DocumentItem item in list.Items)
            {
                PageItem leadingSym = GetLeadingSymol(list, index++);
                if (leadingSym != null)
                {
                    leadingSym.Location.X = 0;
                    // The symbol keeps its own vertical offset, and the item's starting Y is added
                    // to it.
                    leadingSym.Location.Y += listArea.Ypos;
                    listArea.Items.Add(leadingSym);
                }
                listArea.Layout(item, ref margin);
                listArea.AdvanceVertical(list.Style.ItemSpacing);
            }

            // The parent cursor drops by the Y the list area reached.
            Ypos += listArea.Ypos;
            this.HandleAlignment(list.Style.Align, listArea);
            list.Bound = listArea.OuterBound;
        }

        /// <summary>
        /// Builds the marker for the item at a zero-based index. Disc and circle markers are
        /// circles with a radius of a third of the font size; the circle is outlined in the font
        /// color and filled with the fill color. Square is half the font size. Decimal and alpha
        /// markers are text bottom-aligned to the paragraph line height. Any other style returns
        /// null, and LayoutList then adds no symbol.
        /// </summary>
        internal static PageItem GetLeadingSymol(List list, int index)
        {
            switch (list.Style.LeadingSymbol)
            {
                case LeadingSymbol.Disc:
                    {
                        Circle symbol = new Circle();
                        symbol.Radius = list.Style.Font.Size / 3;
                        symbol.Location.Y = list.Style.Font.Height / 2;
                        symbol.Color = list.Style.FontColor;
                        return symbol;
                    }

                case LeadingSymbol.Circle:
                    {
                        Circle symbol = new Circle();
                        symbol.Radius = list.Style.Font.Size / 3;
                        symbol.Location.Y = list.Style.Font.Height / 3;
                        // The outline is a tenth of the font size but never thinner than 1.
                        symbol.Border.Width = Math.Max(1, list.Style.Font.Size / 10);
                        symbol.Border.Color = list.Style.FontColor;
                        symbol.Color = list.Style.FillColor;
                        return symbol;
                    }

                case LeadingSymbol.Square:
                    {
                        Rect symbol = new Rect();
                        symbol.Width = list.Style.Font.Size / 2;
                        symbol.Height = list.Style.Font.Size / 2;
                        symbol.Location.Y = list.Style.Font.Size / 3;
                        symbol.Color = list.Style.FontColor;
                        return symbol;
                    }

                case LeadingSymbol.Decimal:
                    {
                        Text symbol = new Text();
                        // Numbers count from 1: index 0 gives "1.", index 4 gives "5.".
                        symbol.Chars = (index + 1).ToString() + ".";
                        symbol.Color = list.Style.FontColor;
                        symbol.Font = list.Style.Font;
                        // Setting Y to the line height minus the text height lines the number's
                        // bottom up with the line.
                        symbol.Location.Y = list.Styles.ParagraphStyle.LineHeight - symbol.Bound.Height;
                        return symbol;
                    }

                case LeadingSymbol.LowerAlpha:
                    {
                        Text symbol = new Text();
                        // Letters count from 'a' by index: 0 gives "a.", 2 gives "c.".
                        symbol.Chars = ((char)(('a' + index))) + ".";
                        symbol.Color = list.Style.FontColor;
                        symbol.Font = list.Style.Font;
                        symbol.Location.Y = list.Styles.ParagraphStyle.LineHeight - symbol.Bound.Height;
                        return symbol;
                    }

                case LeadingSymbol.UpperAlpha:
                    {
                        Text symbol = new Text();
                        symbol.Chars = ((char)(('A' + index))) + ".";
                        symbol.Color = list.Style.FontColor;
                        symbol.Font = list.Style.Font;
                        symbol.Location.Y = list.Styles.ParagraphStyle.LineHeight - symbol.Bound.Height;
                        return symbol;
                    }
            }

            return null;
        }

        /// <summary>
        /// Lays a table out in a child area on a grid of column and row edges. Columns come from
        /// the table's widths, and each row's bottom edge is set by the tallest cell ending there.
        /// Per-row fill rectangles, separator lines, an outer border rectangle and a spacing
        /// rectangle are then added. Finally cells are stretched to their row heights and aligned,
        /// and the cursor drops below the table.
        /// </summary>
        public void LayoutTable(Table table, ref float margin)
        {
            // With any cell spacing, one unit is used for the spacing ring and separator lines;
            // otherwise 0.
            float scaling = table.Style.CellSpacing > 0 ? 1 : 0;
            // Offset of the grid from the table's outer edge. Example: border 2 with spacing gives
            // 3.
            float scalingB = table.Style.Border.Width + scaling;
            float leftPosition = Xpos;
            float topPosition = Ypos;

            float[] columnWidths = table.GetColumnWidths(AvailableSpace);
            float[] rowBounds = new float[table.Rows.Count + 1];
            float[] columnBounds = new float[columnWidths.Length + 1];
            LayoutArea tableArea = new LayoutArea(this, leftPosition, leftPosition + table.Width + scalingB * 2, topPosition);
            // Edges start at scalingB and accumulate the widths: widths 50 and 70 give column
            // edges 3, 53, 123.
            rowBounds[0] = scalingB;
            columnBounds[0] = scalingB;
            int i;
            for (i = 0; i < columnWidths.Length; i++)
            {
                columnBounds[i + 1] = columnBounds[i] + columnWidths[i];
            }

            // Position in tableArea.Items before any cell area. Each row's fill rectangle is
            // inserted here, ahead of the cell areas.
            int fillposition = tableArea.Items.Count;
            // layouting
            for (int r = 0; r < table.Rows.Count; r++)
            {
                TableRow row = (TableRow)table.Rows[r];
                foreach (object obj in row.Cells)
                {
                    TableCell cell = (TableCell)obj;

                    float originLeft = columnBounds[cell.ColumnIndex];
                    float originRight = columnBounds[cell.ColumnIndex + cell.ColumnSpan] ;
                    float originTop = rowBounds[r] ;
                    LayoutArea cellArea = new LayoutArea(tableArea, originLeft, originRight, originTop);
                    margin = 0;
                    cellArea.Layout(cell, ref margin);
                    // A row's bottom edge is the larger of its current value and this row's top
                    // plus the height the cell used. A cell spanning several rows raises the edge
                    // where its span ends.
                    rowBounds[r + cell.RowSpan] = Math.Max(rowBounds[r + cell.RowSpan], rowBounds[r] + cellArea.Ypos);
                }

                // fill color
                Rect rect = new Rect();
                rect.Location = new PointF(columnBounds[0], rowBounds[r]);
                rect.Width = columnBounds[columnBounds.Length - 1] - columnBounds[0];
                rect.Height = rowBounds[r + 1] - rowBounds[r];
                // A transparent table fill is drawn as white behind each row.
                rect.Color = table.Style.FillColor == Color.Transparent ? Color.White : table.Style.FillColor;
                rect.Border.Width = 0;
                rect.Border.Color = table.Style.FillColor;
                tableArea.Items.Insert(fillposition, rect);

                // draw border
                int lastcell = ((TableCell)row.Cells[row.Cells.Count - 1]).ColumnIndex;
                foreach (object obj in row.Cells)
                {
                    TableCell cell = (TableCell)obj;

                    float left = columnBounds[cell.ColumnIndex];
                    float right = columnBounds[cell.ColumnIndex + cell.ColumnSpan];

                    float width = scaling;
                    Line rightBorder = new Line();
                    rightBorder.Location = new PointF(right, rowBounds[r]);
                    rightBorder.Endpoint = new PointF(right, rowBounds[r + cell.RowSpan]);
                    // Separators are one unit wide either way: with spacing they take the table
                    // fill color, without it the cell's fill color.
                    rightBorder.Width = scaling > 0 ? width : 1;
                    rightBorder.Color = scaling > 0 ? table.Style.FillColor : cell.Style.FillColor;

                    Line topBorder = new Line();
                    topBorder.Location = new PointF(left, rowBounds[r]);
                    topBorder.Endpoint = new PointF(right, rowBounds[r]);
                    topBorder.Width = scaling > 0 ? width : 1;
                    topBorder.Color = scaling > 0 ? table.Style.FillColor : cell.Style.FillColor;

                    // The first row gets no top separator.
                    if (r != 0)
                        tableArea.Items.Add(topBorder);

                    if (cell.ColumnIndex != lastcell)
                        tableArea.Items.Add(rightBorder);
                }
            }


            // A bordered table gets a solid rectangle in the border color that extends scalingB
            // beyond the grid on every side. It is inserted at index 0, so it comes before
            // everything else in the table's items.
            if (table.Style.Border.Width > 0)
            {
                Rect rect = new Rect();
                rect.Location = new PointF(columnBounds[0] - scalingB, rowBounds[0] - scalingB);
                rect.Width = columnBounds[columnBounds.Length - 1] - columnBounds[0] + scalingB * 2;
                rect.Height = rowBounds[rowBounds.Length - 1] - rowBounds[0] + scalingB * 2;
                rect.Color = table.Style.Border.Color;
                rect.Border.Color = table.Style.Border.Color;

                tableArea.Items.Insert(0, rect);
            }

            // With spacing, a fill-colored rectangle inset by the border width is inserted at
            // index 1, covering the one-unit spacing ring. Example: border 2 with the grid
            // starting at 3 puts the outer rectangle at 0 and this one at 2.
            if (scaling > 0)
            {
                // draw the excessive edge.
                Rect rect = new Rect();
                rect.Location = new PointF(columnBounds[0] - scalingB + table.Style.Border.Width, rowBounds[0] - scalingB + table.Style.Border.Width);
                rect.Width = columnBounds[columnBounds.Length - 1] - columnBounds[0] + 2 * (scalingB - table.Style.Border.Width);
                rect.Height = rowBounds[rowBounds.Length - 1] - rowBounds[0] + 2 * (scalingB - table.Style.Border.Width);
                rect.Color = table.Style.FillColor;
                rect.Border.Color = table.Style.FillColor;
                tableArea.Items.Insert(1, rect);
            }

            // setting the InnerBound of TableCell in lines.
            for (int r = 0; r < table.Rows.Count; r++)
            {
                TableRow row = (TableRow)table.Rows[r];
                foreach (object obj in row.Cells)
                {
                    TableCell cell = (TableCell)obj;
                    cell.LayoutArea.InnerBound.Bottom = rowBounds[r + cell.RowSpan] - rowBounds[r];
                    cell.LayoutArea.OuterBound.Bottom = cell.LayoutArea.InnerBound.Bottom + table.Style.Border.Width;
                    cell.HandleAlignment();
                }
            }

            // advance the cursor
            Ypos += rowBounds[rowBounds.Length - 1] + table.Style.Border.Width * 3 + scaling;
            // The finished table area is aligned within this area's inner bound.
            this.HandleAlignment(table.Style.Align, tableArea);
            table.Bound = tableArea.OuterBound;
        }

        /// <summary>
        /// Shifts all four outer edges; children are positioned relative to this bound, so the
        /// whole area moves with its content.
        /// </summary>
        public override void MoveLocation(float displaceX, float displaceY)
        {
            OuterBound.Left += displaceX;
            OuterBound.Top += displaceY;
            OuterBound.Right += displaceX;
            OuterBound.Bottom += displaceY;
        }
    }
}
