/*
 * Converts HTML, given as a string or fetched from a URL, into a PDF. Both constructors first
 * resolve relative references and strip script blocks, and init then builds the HTML tree, the PDF
 * document and the writer. Render registers anchors, sizes the page and walks the tree through
 * CovertNode. Tables, cells and divs open nested rectangles whose parents wait on rectstack, and
 * each open table's column layout sits on colsStack. Positioned divs are collected in rectList and
 * rendered after the root. Page settings must be set before the first Render or Save, and Save
 * renders only once.
 */
namespace RTE.Convertor.PDF
{
    using System;
    using System.Collections;
    using System.IO;
    using System.Net;
    using System.Text;
    using System.Web;
    using System.Drawing;
    using System.Text.RegularExpressions;

    public class HTML2PDF
    {
        /// <summary>
        /// When true, Render grows pageheight so the whole content fits on one page.
        /// </summary>
        private bool singlepage;
        private int pagewidth;
        private int pageheight;

        /// <summary>
        /// Set by Render; Save renders only while this is still false.
        /// </summary>
        private bool rendered;
        private HTMLTree htmlTree = null;
        private string pdf = "";
        private PDFWriter writer = null;
        private PDFDocument pdfDoc = null;
        /// <summary>
        /// Wrap flag handed to AddText for the current node; CovertNode recomputes it for each node
        /// and clears it before visiting children.
        /// </summary>
        private bool warp = false;

        private ArrayList pagestack = null;
        /// <summary>
        /// Column layout of each open table, innermost last; tr, td and th read the top entry.
        /// </summary>
        private ArrayList colsStack = null;
        /// <summary>
        /// Parents of the currently open table, cell and div rectangles, pushed on entry and popped
        /// after the node's children.
        /// </summary>
        private ArrayList rectstack = null;
        /// <summary>
        /// Absolutely or relatively positioned div rectangles; they sit outside the flow and are
        /// measured and rendered separately in Render.
        /// </summary>
        private ArrayList rectList = null;

        private PDFRect rootRect;
        private PDFRect currRect;

        private bool isEmpty = false;

        public HTML2PDF(string html)
        {
            // Relative references are resolved against the current web request, so this
            // constructor needs an active HttpContext.
            html = FixHTML(html, null, null);
            init(html);
        }

        public string PDF
        {
            get { return pdf; }
        }

        public HTML2PDF(Uri url)
        {
            // Any failure while fetching or converting sets IsEmpty and leaves init unfinished, so
            // IsEmpty is how a caller learns that no document was prepared.
            try
            {
                string html = GetUrlAsString(url);
                html = EditorUtility.ConvertToXml(html, true, false, true);
                html = EditorUtility.CleanUpHTMLCode(html);

                init(html);
            }
            catch
            {
                isEmpty = true;
            }
        }

        public string GetUrlAsString(Uri url)
        {
            string text;
            // read intial html
            WebRequest r = WebRequest.Create(url);
            using (WebResponse ws = r.GetResponse())
            {
                using (Stream str = ws.GetResponseStream())
                {
                    // UTF-8 is the default, but a byte order mark in the response overrides it.
                    using (StreamReader sr = new StreamReader(str, Encoding.UTF8, true))
                    {
                        text = sr.ReadToEnd().Trim();
                    }
                }
            }

            // Root keeps scheme and authority; folder keeps the absolute URI up to and including
            // its last slash, so a page at /docs/page.html yields a folder ending in /docs/.
            string urlFolder = url.AbsoluteUri;
            string urlRoot = url.GetLeftPart(UriPartial.Authority);
            urlFolder = urlFolder.Substring(0, urlFolder.LastIndexOf("/") + 1);
            // Passing both values explicitly keeps FixHTML from reading HttpContext.
            text = FixHTML(text, urlRoot, urlFolder);
            return text;
        }

        private void init(string html)
        {
            htmlTree = new HTMLTree(html);
            pdfDoc = new PDFDocument(htmlTree.Title);
            writer = new PDFWriter(pdfDoc);
            pagestack = new ArrayList();
            colsStack = new ArrayList();
            singlepage = true;
            // Default page size; Render may widen the width to fit the body and, in single-page
            // mode, grow the height.
            pagewidth = 596;
            pageheight = 842;
            rendered = false;

            rectList = new ArrayList();
            rectstack = new ArrayList();
        }

        private string FixHTML(string html, string urlroot, string urlfolder)
        {
            // If either value is missing, both come from the current HTTP request: the authority
            // becomes the root, and the request path up to its last slash becomes the folder.
            if (urlroot == null || urlfolder == null)
            {
                urlroot = HttpContext.Current.Request.Url.GetLeftPart(UriPartial.Authority);
                urlfolder = urlroot + HttpContext.Current.Request.Path.Substring(0, HttpContext.Current.Request.Path.LastIndexOf("/") + 1);

            }
            html = EditorUtility.ConvertRelativeToAbsoluteRefs(urlroot, urlfolder, html);
            // (.|\n) lets the lazy match cross line breaks, since '.' alone stops at a newline;
            // each script block is removed from its opening tag to the nearest closing tag.
            html = Regex.Replace(html, "<script((.|\n)*?)</script>", "", RegexOptions.IgnoreCase | RegexOptions.Multiline);
            return html;
        }

        public bool IsEmpty
        {
            get
            {
                return isEmpty;
            }
        }

        public void Save(string filePath)
        {
            // Render runs at most once through Save, so settings changed after the first Save do
            // not change the output.
            if (!rendered)
                Render();
            writer.Save(filePath);
        }

        public void Save(Stream stream)
        {
            if (!rendered)
                Render();
            writer.Save(stream);
        }

        public void Render()
        {
            // Anchors must be registered before CovertNode, which looks up each node's ID in
            // pdfDoc.Anchors.
            GetIDListFromNode(htmlTree.RootNode);

            HTMLNode bodyNode = htmlTree.BodyNode;
            // The extra 55 equals the left margin 20 plus the right margin 35 set below. A body
            // 700 wide raises the page width to 755, while a missing body yields -1 and keeps the
            // width.
            int pageMaxWdith = MaxPageWidth(bodyNode);
            if (pagewidth < pageMaxWdith + 55)
                pagewidth = pageMaxWdith + 55;

            pdfDoc.PageWidth = pagewidth;
            rootRect = new PDFRect(pdfDoc, pagewidth, 0);
            rootRect.Rect.TopBorder.Margin = 15;
            rootRect.Rect.LeftBorder.Margin = 20;
            rootRect.Rect.RightBorder.Margin = 35;
            rootRect.Rect.BottomBorder.Margin = 20;

            currRect = rootRect;

            rendered = true;

            // -1 marks a position outside any list, so li nodes outside ul or ol get no marker.
            int listIndex = -1;
            CovertNode(htmlTree.RootNode, new FontStyle(HTMLTree.defaultFontName,
                HTMLTree.defaultFontSize / 2, Color.Black, Color.Empty),
                ref listIndex);

            // The root must be finished before its height is read for the page size.
            rootRect.Finished();

            // Page height must cover the lowest bottom edge of the flow and of every positioned
            // div. A root of height 1000 and a div at top 900 with height 300 give 1200, and
            // single-page mode then sets the page height to 1230.
            int baseHeight = rootRect.Height;
            for (int pos = 0; pos < rectList.Count; pos++)
            {
                PDFRect absRect = (PDFRect)rectList[pos];
                if (absRect.Top + absRect.Height > baseHeight)
                    baseHeight = absRect.Top + absRect.Height;
            }
            // Outside single-page mode the configured page height is kept as is.
            if (singlepage)
                if (baseHeight > pageheight)
                    pageheight = baseHeight + 30;
            pdfDoc.PageHeight = pageheight;
            // Positioned divs are rendered after the root content, in the order they were met.
            rootRect.RenderPDF();

            for (int pos = 0; pos < rectList.Count; pos++)
            {
                ((PDFRect)rectList[pos]).RenderPDF();
            }

            // The document is finished before the writer, and Save writes only afterwards.
            pdfDoc.Finish();
            writer.Finish();

        }
        /// <summary>
        /// Read by Render, so it must be set before the first Render or Save.
        /// </summary>
        public bool RenderSinglePageContent
        {
            get
            {
                return singlepage;
            }
            set
            {
                singlepage = value;
            }
        }
        /// <summary>
        /// Acts as a minimum once rendering starts, since Render widens it to the body width plus
        /// margins.
        /// </summary>
        public int PageWidth
        {
            get
            {
                return pagewidth;
            }
            set
            {
                pagewidth = value;
            }
        }

        /// <summary>
        /// In single-page mode Render replaces it when the content is taller.
        /// </summary>
        public int PageHeight
        {
            get
            {
                return pageheight;
            }
            set
            {
                pageheight = value;
            }
        }

        /// <summary>
        /// Converts one node and, recursively, its children into the rectangle tree. It derives the
        /// node's style from the inherited one, may open a nested rectangle, and adds the node's
        /// own text, rule, image or form. It then visits the children, closes what it opened and
        /// ends the line. listIndex is the parent's list counter, shared by reference among
        /// siblings.
        /// </summary>
        private void CovertNode(HTMLNode node, FontStyle fontStyle, ref int listIndex)
        {
            // Skipping head also skips all its children.
            if (node.TagName.Equals("head"))
                return;
            // A font element with no children and only whitespace text adds nothing.
            if (node.TagName.Equals("font") && node.Nodes.Count == 0)
            {
                string fontText = node.Text.Trim(new char[] { ' ', '\n', '\t', '\r' });
                if (fontText.Equals(String.Empty))
                    return;
            }

            int pdfIndex = pdfDoc.Anchors.IndexOf(node.ID);
            PDFAnchor pdfanchor = null;
            // GetIDListFromNode registers only the first node with a given ID, so later nodes with
            // the same ID get no anchor.
            if (pdfIndex != -1 && pdfDoc.Anchors[pdfIndex].IDNode == node)
            {
                pdfanchor = pdfDoc.Anchors[pdfIndex];
            }


            FontStyle curFont = fontStyle;
            // Counter handed to the children; it stays -1 unless this node is ul or ol.
            int curIndex = -1;
            Alignment align = Alignment.Default;

            int styleIndex = -1;
            DivPos divPos = new DivPos();

            styleIndex = node.Css.Css.IndexOf("display", CssType.ForAll, "");
            if (styleIndex != -1)
            {
                // Returning here drops the whole subtree.
                if (node.Css.Css[styleIndex].Value.Trim().ToLower().Equals("none"))
                    return;
            }
            styleIndex = node.Css.Css.IndexOf("font-size", CssType.ForAll, "");
            if (styleIndex == -1)
            {
                // Without font-size, the HTML size attribute is mapped by (n - 1) * 2 + 10 and
                // then doubled: if FontSizeFromHTML yields 3, the size becomes 14 and then 28.
                styleIndex = node.Css.Css.IndexOf("size", CssType.ForAll, "");

                if (styleIndex != -1)
                {
                    string size = node.Css.Css[styleIndex].Value.Trim();
                    curFont.FontSize = (uint)HTMLTree.FontSizeFromHTML(size);
                    curFont.FontSize = (curFont.FontSize - 1) * 2 + 10;
                    curFont.FontSize *= 2;
                }
            }
            else
            {
                string size = node.Css.Css[styleIndex].Value.Trim();
                curFont.FontSize = (uint)HTMLTree.FontSizeFromHTML(size);
            }
            styleIndex = node.Css.Css.IndexOf("font-family", CssType.ForAll, "");
            styleIndex = node.Css.Css.IndexOf("color", CssType.ForAll, "");
            if (styleIndex != -1)
            {
                string color = node.Css.Css[styleIndex].Value.Trim();
                curFont.FontColor = HTMLTree.ColorFromHTML(color);
            }

            // align
            styleIndex = node.Css.Css.IndexOf("align", CssType.ForAll, "");
            // Tables are excluded here, so a table's align attribute changes neither the inherited
            // text alignment nor the alignment of the line holding the table.
            if (styleIndex != -1 && !node.TagName.Equals("table"))
            {
                string alignVal = node.Css.Css[styleIndex].Value.Trim();
                align = HTMLTree.AlignFromHtml(alignVal);
                if (!node.TagName.Equals("table"))
                {
                    if (curFont.Align != align)
                    {
                        curFont.Align = align;
                    }
                    else
                    {
                        // An alignment equal to the inherited one counts as no change, so the wrap
                        // and line-break rules below treat the node as default-aligned.
                        align = Alignment.Default;
                    }
                }
            }
            // get background
            if (!node.TagName.Equals("table") && !node.TagName.Equals("tr") && !node.TagName.Equals("td") && !node.TagName.Equals("th"))
            {
                // Table parts are left out. CSS background-color wins over the bgcolor attribute,
                // and on body it colours the whole document instead of the text.
                styleIndex = node.Css.Css.IndexOf("background-color", CssType.ForAll, "");
                Color color = Color.Empty;
                if (styleIndex != -1)
                {
                    color = HTMLTree.ColorFromHTML(node.Css.Css[styleIndex].Value.Trim());
                }
                else
                {
                    Param attribute = node.Param.ByName("bgcolor");
                    if (attribute != null)
                    {
                        color = HTMLTree.ColorFromHTML(attribute.Value.Trim());
                    }
                }
                if (color != Color.Empty)
                    if (node.TagName.Equals("body"))
                    {
                        pdfDoc.BGColor = color;
                    }
                    else
                    {
                        curFont.BgColor = color;
                    }
            }

            // for special tag
            switch (node.TagName)
            {
                // Tag-specific styling runs after the CSS steps, so heading sizes override any
                // font-size from CSS.
                case "i":
                case "em":
                    curFont.IsItalic = true;
                    break;
                case "b":
                case "strong":
                    curFont.IsBold = true;
                    break;
                case "u":
                    curFont.IsUnderLine = true;
                    break;
                case "center":
                    curFont.Align = Alignment.Center;
                    break;
                case "h1":
                    curFont.FontSize = 24;
                    curFont.IsBold = true;
                    break;
                case "h2":
                    curFont.FontSize = 18;
                    curFont.IsBold = true;
                    break;
                case "h3":
                    curFont.FontSize = 14;
                    curFont.IsBold = true;
                    break;
                case "h4":
                    curFont.FontSize = 12;
                    curFont.IsBold = true;
                    break;
                case "h5":
                    curFont.FontSize = 10;
                    curFont.IsBold = true;
                    break;
                case "h6":
                    curFont.FontSize = 8;
                    curFont.IsBold = true;
                    break;
                case "a":
                    curFont.IsUnderLine = true;
                    if (node.Param.ByName("href") != null)
                        curFont.Link = node.Param.ByName("href").Value;
                    break;
                case "sub":
                    curFont.Raise = RaiseType.Sub;
                    break;

                case "sup":
                    curFont.Raise = RaiseType.Sup;
                    break;
                case "ul":
                    // ul makes its children's li nodes use a fixed marker, and ol makes them count
                    // from 1.
                    curIndex = 0;
                    break;
                case "ol":
                    curIndex = 1;
                    break;
                case "li":
                    // The counter is the parent's variable, passed by ref, so each li in one
                    // ordered list advances it: three items get 1., 2. and 3., while unordered
                    // items all get the same marker character.
                    if (listIndex == 0)
                    {
                        node.Text = String.Format("{0}    ", (char)183) + node.Text;
                    }
                    else if (listIndex > 0)
                    {
                        node.Text = String.Format("{0}.    ", listIndex) + node.Text;
                        listIndex++;
                    }
                    break;

            }

            // Only adds underline; a value such as none never clears an underline inherited or set
            // by a.
            styleIndex = node.Css.Css.IndexOf("text-decoration", CssType.ForAll, "");
            if (styleIndex != -1)
            {
                string val = node.Css.Css[styleIndex].Value.Trim();
                if (val.ToLower().Equals("underline"))
                    curFont.IsUnderLine = true;
            }

            switch (node.TagName)
            {
                case "h1":
                case "h2":
                case "h3":
                case "h4":
                case "h5":
                case "h6":
                case "br":
                case "p":
                case "li":
                case "hr":
                case "ul":
                case "ol":
                case "div":
                case "table":
                    // Block-level tags start on a fresh line before their content.
                    currRect.NewLine();
                    warp = true;
                    break;
                default:
                    // Inline content wraps unless this node introduced center or right alignment.
                    if (align != Alignment.Center && align != Alignment.Right)
                    {
                        warp = true;
                    }
                    else
                    {
                        warp = false;
                    }
                    break;
            }

            if (node.TagName.Equals("table"))
            {
                currRect.NewLine();

                // Available width is the parent's width minus its left and right margins, and the
                // table is placed at the parent's left edge.
                int width = currRect.Width - currRect.Rect.LeftBorder.Margin - currRect.Rect.RightBorder.Margin;
                PDFTable myRect = new PDFTable(pdfDoc, width, currRect.Left);
                myRect.RelateNode = node;
                currRect.CurrLine.Align = align;
                currRect.CurrLine.AddRect(myRect);

                // The parent is pushed before switching, and popped again after the table's
                // children.
                rectstack.Add(currRect);
                currRect = myRect;

                TableCols cols = new TableCols();

                HTMLTree.ParseRectStyleFromHTML(node, cols.TableRect);
                colsStack.Add(cols);

                cols.RowRect.AssignTo(currRect.Rect);
                // A negative width means the table set none, so it takes the full available width.
                if (cols.TableRect.Width < 0)
                {
                    cols.TableRect.Width = width;
                    currRect.Width = width;
                }
            }
            else if (node.TagName.Equals("tr"))
            {
                // A row outside any table is skipped together with its cells.
                if (colsStack.Count == 0)
                    return;
                // A row starts on a new line only if the current line already has content.
                if (currRect.CurrLine.CurrWidth > 0)
                    currRect.NewLine();

                TableCols cols = (TableCols)colsStack[colsStack.Count - 1];
                // Column widths for this row are computed against the table's inner width.
                PDFUtils.GetColsInfoFromNode(node, cols,
                    currRect.Width - currRect.Rect.LeftBorder.Margin - currRect.Rect.RightBorder.Margin);

                ((PDFTable)currRect).ColCount = cols.Count;
            }
            else if (node.TagName.Equals("td") || node.TagName.Equals("th"))
            {
                if (colsStack.Count == 0)
                    return;
                TableCols cols = (TableCols)colsStack[colsStack.Count - 1];
                // With no current column, the cell and its children are skipped.
                if (cols.CurreCol == null)
                    return;
                curFont.Align = cols.CurreCol.Rect.Align;
                int width = cols.CurreCol.Rect.Width;
                // A spanning cell adds the widths of the following columns it covers: colspan 3 on
                // column 1 adds columns 2 and 3.
                if (cols.CurreCol.ColSpan > 1)
                {
                    for (int pos = cols.IndexOf(cols.CurreCol) + 1; pos < cols.IndexOf(cols.CurreCol) + cols.CurreCol.ColSpan; pos++)
                    {
                        width += cols[pos].Rect.Width;
                    }
                }
                // The cell is placed at the table's running column offset and widens the current
                // line by its own width.
                PDFRect myRect = new PDFRect(pdfDoc, width, cols.CurreWidth);
                myRect.RelateNode = node;
                myRect.ShowCol = cols.CurreCol.ColSpan;
                myRect.ShowRow = cols.CurreCol.RowSpan;
                cols.CurreCol.Rect.AssignTo(myRect.Rect);
                rectstack.Add(currRect);
                currRect.CurrLine.AddRect(myRect);
                currRect.CurrLine.CurrWidth += myRect.Width;
                currRect = myRect;
            }
            else if (node.TagName.Equals("div"))
            {
                // A div with no positive width takes the parent's full width.
                HTMLTree.ParseDivStyle(node, divPos);
                if (divPos.Width <= 0)
                {
                    divPos.Width = currRect.Width;
                }

                PDFRect myRect;
                // Positioned divs use their own left and top, stay out of the parent's lines and
                // go to rectList; relative is treated like absolute.
                if (divPos.PosType == PositionType.Absolute ||
                    divPos.PosType == PositionType.Relative
                    )
                {
                    myRect = new PDFRect(pdfDoc, divPos.Width, divPos.Left);
                    myRect.Top = divPos.Top;

                    rectList.Add(myRect);
                }
                else
                {
                    // Static divs open a new line and start at its current width.
                    currRect.NewLine();
                    myRect = new PDFRect(pdfDoc, divPos.Width, currRect.CurrLine.CurrWidth);
                    currRect.CurrLine.AddRect(myRect);
                }
                myRect.RelateNode = node;
                rectstack.Add(currRect);
                currRect = myRect;
            }
            else if (HTMLTree.IsForm(node.TagName))
            {
                HTMLForm form = new HTMLForm(node);
                currRect.AddForm(form);
            }

            // Whitespace-only text in a td is dropped.
            if (node.HasText && node.Text != string.Empty)
            {
                if (node.TagName.Equals("td") && node.Text.Trim().Equals(string.Empty))
                {
                }
                else
                {
                    currRect.AddText(node.Text, curFont, warp, pdfanchor);
                }
            }
            else if (node.TagName.Equals("hr"))
            {
                // hr width defaults to the full rectangle. A percentage scales it, so 50% of 500
                // is 250, and any other value is parsed as an absolute number; float.Parse throws
                // if the value is not numeric.
                float width = currRect.Width;
                Param attribute = node.Param.ByName("width");
                if (attribute != null)
                {
                    string widStr = attribute.Value.Trim();
                    if (widStr.EndsWith("%"))
                    {
                        widStr = widStr.Substring(0, widStr.Length - 1);
                        width *= float.Parse(widStr) / 100.0f;
                    }
                    else
                    {
                        width = float.Parse(widStr);
                    }
                }
                // Thickness is 0.42 per size unit, so size 2 gives 0.84.
                float height = 0.42f;
                attribute = node.Param.ByName("size");
                if (attribute != null)
                {
                    height *= float.Parse(attribute.Value.Trim());
                }
                Color color = curFont.FontColor;
                attribute = node.Param.ByName("color");
                if (attribute != null)
                {
                    color = HTMLTree.ColorFromHTML(attribute.Value.Trim());
                }

                // The rule is centered: a 250-wide rule in a rectangle 500 wide starts at 125.
                LineStyle line = new LineStyle((currRect.Width - width) / 2, 1, width, height, color);
                currRect.AddLine(line);
            }
            else if (node.TagName.Equals("img"))
            {
                Param attribute = node.Param.ByName("src");
                string context = "";
                if (attribute != null)
                {
                    context = attribute.Value.Trim();
                }
                // An image without a usable src is skipped, along with any children.
                if (context == string.Empty || context == "#")
                    return;
                ImageStyle imgStyle = new ImageStyle(context);
                attribute = node.Param.ByName("width");
                if (attribute != null)
                {
                    imgStyle.Width = HTMLTree.FontSizeFromHTML(attribute.Value.Trim());
                }
                attribute = node.Param.ByName("height");
                if (attribute != null)
                {
                    imgStyle.Height = HTMLTree.FontSizeFromHTML(attribute.Value.Trim());
                }
                currRect.AddImage(imgStyle, curFont, pdfanchor);
            }

            // Cleared so the children decide their own wrapping.
            warp = false;

            //--sub nodes
            for (int pos = 0; pos < node.Nodes.Count; pos++)
            {
                // Children receive this node's style and its list counter by reference.
                CovertNode(node.Nodes[pos], curFont, ref curIndex);
            }

            //--after operation
            if (node.TagName.Equals("table"))
            {
                // The table's column entry is popped, and cellpadding, or 0 when absent, goes to
                // AdjustWidth before the table is finished and measured.
                TableCols cols = (TableCols)colsStack[colsStack.Count - 1];
                colsStack.RemoveAt(colsStack.Count - 1);

                Param cellSpacing = node.Param.ByName("cellpadding");
                if (cellSpacing != null)
                {
                    ((PDFTable)currRect).AdjustWidth(HTMLTree.FontSizeFromHTML(cellSpacing.Value.Trim()));
                }
                else
                {
                    ((PDFTable)currRect).AdjustWidth(0);
                }
                currRect.Finished();

                // Size is read before currRect is swapped back to the parent.
                int oldWidth = currRect.Width;
                int oldHeight = currRect.Height;

                if (rectstack.Count > 0)
                {
                    currRect = (PDFRect)rectstack[rectstack.Count - 1];
                    rectstack.RemoveAt(rectstack.Count - 1);
                }
                else
                    currRect = rootRect;

                // The parent line takes the table's height and advances by its width, and a new
                // line follows the table.
                currRect.CurrLine.LineHeight = oldHeight;
                currRect.CurrLine.CurrWidth += oldWidth;
                currRect.NewLine();
            }
            else if (node.TagName.Equals("tr"))
            {
                TableCols cols = (TableCols)colsStack[colsStack.Count - 1];
                // After each row's cells are placed, the span bookkeeping is updated, the cell
                // heights on the line are adjusted and the row's line is closed.
                cols.DecSpans();

                currRect.CurrLine.AdjustRectHeight();
                currRect.CurrLine.PEnd = true;
                currRect.NewLine();
            }
            else if (node.TagName.Equals("td") || node.TagName.Equals("th"))
            {
                TableCols cols = (TableCols)colsStack[colsStack.Count - 1];
                cols.CurreCol.IsUsed = true;
                currRect.Finished();
                // A cell is at least as tall as its column's declared height.
                if (cols.CurreCol.Rect.Height > currRect.Height)
                    currRect.Height = cols.CurreCol.Rect.Height;

                int oldHeight = currRect.Height;
                int showRow = currRect.ShowRow;

                if (rectstack.Count > 0)
                    currRect = (PDFRect)rectstack[rectstack.Count - 1];
                else
                    currRect = rootRect;
                rectstack.RemoveAt(rectstack.Count - 1);

                // Only cells spanning a single row raise the row height, so a rowspan cell does
                // not stretch the row it starts in.
                if (currRect.CurrLine.LineHeight < oldHeight && showRow == 1)
                    currRect.CurrLine.LineHeight = oldHeight;
                // Advances to the next column for the following cell.
                cols.Next();
            }
            else if (node.TagName.Equals("div"))
            {
                currRect.Finished();
                int oldHeight = currRect.Height;

                if (rectstack.Count > 0)
                {
                    currRect = (PDFRect)rectstack[rectstack.Count - 1];
                    rectstack.RemoveAt(rectstack.Count - 1);
                }
                else
                    currRect = rootRect;

                // Only in-flow divs raise the parent line's height; positioned ones are measured
                // separately in Render.
                if (divPos.PosType != PositionType.Absolute &&
                    divPos.PosType != PositionType.Relative &&
                    currRect.CurrLine.LineHeight < oldHeight)
                {
                    currRect.CurrLine.LineHeight = oldHeight;
                }
            }
            // td, th and tr manage their own lines above, and other inline tags end the line
            // unless they set center or right alignment.
            switch (node.TagName)
            {
                case "h1":
                case "h2":
                case "h3":
                case "h4":
                case "h5":
                case "h6":
                case "br":
                case "p":
                case "li":
                case "center":
                case "hr":
                    currRect.NewLine();
                    break;
                case "td":
                case "th":
                case "tr":
                    break;
                default:
                    if (align != Alignment.Center && align != Alignment.Right)
                    {
                        currRect.NewLine();
                    }
                    break;
            }
        }

        /// <summary>
        /// Returns the body width, or -1 when there is no body, so Render keeps the configured
        /// width.
        /// </summary>
        private int MaxPageWidth(HTMLNode node)
        {
            if (node == null)
            {
                return -1;
            }
            else
            {
                return node.Width;
            }
        }

        /// <summary>
        /// Walks the tree depth-first and registers one anchor per distinct non-empty ID, keeping
        /// the first node found; Render runs this before conversion.
        /// </summary>
        private void GetIDListFromNode(HTMLNode node)
        {
            string id = node.ID;
            if (id != String.Empty)
            {
                if (pdfDoc.Anchors.IndexOf(id) < 0)
                {
                    PDFAnchor anchor = new PDFAnchor();
                    anchor.ID = id;
                    anchor.IDNode = node;
                    pdfDoc.Anchors.Add(anchor);
                }
            }
            // get sub ids
            for (int pos = 0; pos < node.Nodes.Count; pos++)
            {
                GetIDListFromNode(node.Nodes[pos]);
            }
        }
    }
}
