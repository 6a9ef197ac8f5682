/*
 * Lays HTML content out into boxes of lines for a PDF and writes them as page content operators,
 * link annotations and form widgets. The style types carry what was read from the HTML. PDFRect
 * breaks text, images, rules and controls into PDFTextLine rows at the width of its content box,
 * and keeps child rects in those rows. Finished (or AdjustContentWidth) sums the line heights, and
 * RenderPDF must come after it, because the background and borders use that height. Positions are
 * kept from the top of the first page; PageAt picks the page, and each y is flipped against
 * doc.PageHeight when written.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Text;

namespace RTE.Convertor.PDF
{
	/// <summary>
	/// The text style a node passes on to its children (a struct, so a child's change stays its own).
	/// FontSize is in points.
	/// </summary>
	public struct FontStyle
	{
		public string FontName;
		public uint FontSize;
		public Color FontColor;
		public Color BgColor;
		public Alignment Align;
		public bool IsBold;
		public bool IsItalic;
		public bool IsUnderLine;
		public string Link;
		public RaiseType Raise;

		public FontStyle(string name, uint size, Color color, Color bgColor)
		{
			FontName = name;
			FontSize = size;
			FontColor = color;
			BgColor = bgColor;
			Align = Alignment.Default;
			IsBold = IsItalic = IsUnderLine = false;
			Link = null;
			Raise = RaiseType.Normal;
		}

		/// <summary>The size text is drawn in: sub- and superscript are smaller.</summary>
		internal float DrawSize
		{
			// Sub- and superscript shrink to 0.7 of the size: a 12 pt superscript is drawn at 8.4
			// pt, and measured at that size too.
			get { return Raise == RaiseType.Normal ? FontSize : FontSize * 0.7f; }
		}
	}

	/// <summary>One side of a box: the inner space (Margin) and the border line.</summary>
	public class RectSide
	{
		public int Margin;
		public int Width;
		/// <summary>
		/// With Type left at NONE the side is never drawn, whatever its Width.
		/// </summary>
		public Color Color = Color.Black;
		public BorderType Type = BorderType.NONE;

		public void AssignTo(RectSide target)
		{
			target.Margin = Margin;
			target.Width = Width;
			target.Color = Color;
			target.Type = Type;
		}
	}

	/// <summary>Box style of a table, cell or div: -1 for Width, Height and OrginWidth means not set.</summary>
	public class RectStyle
	{
		public RectSide TopBorder = new RectSide();
		public RectSide LeftBorder = new RectSide();
		public RectSide RightBorder = new RectSide();
		public RectSide BottomBorder = new RectSide();
		public int Width = -1;
		public int Height = -1;
		public int OrginWidth = -1;
		public Alignment Align = Alignment.Default;
		public Color BgColor = Color.Empty;

		/// <summary>
		/// Copies field by field into the target's own RectSide objects, so the two styles share no
		/// side object afterwards.
		/// </summary>
		public void AssignTo(RectStyle target)
		{
			TopBorder.AssignTo(target.TopBorder);
			LeftBorder.AssignTo(target.LeftBorder);
			RightBorder.AssignTo(target.RightBorder);
			BottomBorder.AssignTo(target.BottomBorder);
			target.Width = Width;
			target.Height = Height;
			target.OrginWidth = OrginWidth;
			target.Align = Align;
			target.BgColor = BgColor;
		}
	}

	/// <summary>One column slot of a table row.</summary>
	public class TableCol
	{
		/// <summary>
		/// Spans start at 1, so a slot with no span attributes covers one column and one row.
		/// </summary>
		public int ColSpan = 1;
		public int RowSpan = 1;
		public bool IsUsed;
		public RectStyle Rect = new RectStyle();
	}

	public class DivPos
	{
		public int Width = -1;
		public int Left;
		public int Top;
		public PositionType PosType = PositionType.Static;
	}

	/// <summary>An image from a URL or a file; its size is the picture's unless set.</summary>
	public class ImageStyle
	{
		/// <summary>
		/// -1 means not set; the Width and Height getters then fall back to the picture's size.
		/// </summary>
		private int width = -1, height = -1;
		private Image image;
		private byte[] data;
		public FileType Type;

		public ImageStyle(string src)
		{
			Uri uri;
			// Only an absolute URI that is not file: counts as a URL; relative paths and file:
			// URIs are read from disk.
			Type = Uri.TryCreate(src, UriKind.Absolute, out uri) && !uri.IsFile ? FileType.URL : FileType.File;
			try
			{
				// A file: URI is read through its LocalPath, and a plain path is used as given.
				Stream stream = Type == FileType.URL ? NetHelper.Get(src) : new MemoryStream(File.ReadAllBytes(uri != null ? uri.LocalPath : src));
				if(stream != null)
				{
					// The stream must be a MemoryStream, or the cast throws and the catch below
					// leaves Image null; the raw bytes are kept in Data for the PDF image object.
					data = ((MemoryStream)stream).ToArray();
					image = Image.FromStream(new MemoryStream(data));
				}
			}
			catch
			{
				// Any failure (no file, no network, bytes that are not a picture) ends here;
				// AddImage then skips the image. Data may already be set when the picture itself
				// failed.
				image = null;
			}
		}

		/// <summary>The picture, null when it could not be read.</summary>
		public Image Image
		{
			get { return image; }
		}

		public byte[] Data
		{
			get { return data; }
		}

		public int Width
		{
			get
			{
				// A set width wins; without a picture the stored value (-1 if unset) comes back.
				if(width > 0 || image == null)
					return width;
				// A set height scales the width to keep the aspect ratio: a 200×100 picture with
				// height 50 gives width 100.
				return height > 0 ? image.Width * height / image.Height : image.Width;
			}
			set { width = value; }
		}

		public int Height
		{
			get
			{
				if(height > 0 || image == null)
					return height;
				// Same rule the other way: a 200×100 picture with width 100 gives height 50.
				return width > 0 ? image.Height * width / image.Width : image.Height;
			}
			set { height = value; }
		}
	}

	/// <summary>A form control of the page: drawn as a box with its value, and an AcroForm field.</summary>
	public class HTMLForm
	{
		public FormFieldType Type = FormFieldType.None;
		public string Name = "";
		public string Value = "";
		public bool Checked;
		public int Width;
		/// <summary>
		/// 18 is the default height of a one-line control; textarea, radio and checkbox change it
		/// below.
		/// </summary>
		public int Height = 18;

		public HTMLForm(HTMLNode node)
		{
			Param attribute;
			// The type attribute is lowercased and defaults to "text" when absent.
			string type = (attribute = node.Param.ByName("type")) != null ? attribute.Value.ToLower() : "text";
			// textarea, select and button decide by tag; every other tag goes by its type
			// attribute, and unknown types become Text.
			switch(node.TagName)
			{
				case "textarea": Type = FormFieldType.TextArea; Height = 40; break;
				case "select": Type = FormFieldType.Select; break;
				case "button": Type = FormFieldType.Submit; break;
				default:
					switch(type)
					{
						case "password": Type = FormFieldType.Password; break;
						case "hidden": Type = FormFieldType.Hidden; break;
						case "image": Type = FormFieldType.Image; break;
						case "submit": case "button": Type = FormFieldType.Submit; break;
						case "reset": Type = FormFieldType.Reset; break;
						case "radio": Type = FormFieldType.Radio; break;
						case "checkbox": Type = FormFieldType.CheckBox; break;
						default: Type = FormFieldType.Text; break;
					}
					break;
			}
			if((attribute = node.Param.ByName("name")) != null)
				Name = attribute.Value;
			// Only the attribute's presence counts, not its value.
			Checked = node.Param.ByName("checked") != null;
			if((attribute = node.Param.ByName("value")) != null)
				Value = attribute.Value;
			else if(Type == FormFieldType.TextArea)
				Value = TextOf(node);
			else if(Type == FormFieldType.Select)
			{
				// The first option fills Value while it is empty, and each later option marked
				// selected overwrites it, so the last selected option wins and the first one is
				// used when none is selected.
				for(int i = 0; i < node.Nodes.Count; i++)
					if(node.Nodes[i].TagName == "option" && (Value == "" || node.Nodes[i].Param.ByName("selected") != null))
						Value = TextOf(node.Nodes[i]);
			}
			else if(node.TagName == "button")
				Value = TextOf(node);
			// Radio and checkbox are 12 wide, hidden fields 0, and all others 120.
			Width = Type == FormFieldType.Radio || Type == FormFieldType.CheckBox ? 12 : Type == FormFieldType.Hidden ? 0 : 120;
			if(Type == FormFieldType.Radio || Type == FormFieldType.CheckBox)
				Height = 12;
			// Text fields take their width from the size attribute (as read by
			// HTMLTree.FontSizeFromHTML) times 7, never under 20.
			if((attribute = node.Param.ByName("size")) != null && Type == FormFieldType.Text)
				Width = Math.Max(20, HTMLTree.FontSizeFromHTML(attribute.Value) * 7);
			// Buttons fit their caption: "OK" gives 2 × 7 + 16 = 30, overriding the width set
			// above.
			if(Type == FormFieldType.Submit || Type == FormFieldType.Reset)
				Width = Value.Length * 7 + 16;
		}

		/// <summary>
		/// Joins the node's text with that of all its descendants, depth first and with no
		/// separator.
		/// </summary>
		private static string TextOf(HTMLNode node)
		{
			string text = node.Text;
			for(int i = 0; i < node.Nodes.Count; i++)
				text += TextOf(node.Nodes[i]);
			return text;
		}
	}

	/// <summary>
	/// One line of a PDFRect: text runs, images, rules and form fields side by side (PDFSubText
	/// items) and the child rects that stand in it (the cells of a table row, a table, a div).
	/// </summary>
	public class PDFTextLine
	{
		/// <summary>
		/// Items and Xs run in parallel: Xs[i] is the x offset of Items[i] from the start of the
		/// line.
		/// </summary>
		internal ArrayList Items = new ArrayList();
		internal ArrayList Xs = new ArrayList();
		private ArrayList rects = new ArrayList();
		/// <summary>
		/// Running sum of item widths; it is also the x at which the next item goes.
		/// </summary>
		private int currWidth;
		private int lineHeight;
		internal float Ascent;
		internal float Descent;
		public Alignment Align = Alignment.Default;
		public bool PEnd;

		public int SubCount
		{
			get { return rects.Count; }
		}

		public PDFRect SubRect(int index)
		{
			return (PDFRect)rects[index];
		}

		public int CurrWidth
		{
			get { return currWidth; }
			set { currWidth = value; }
		}

		public int LineHeight
		{
			// The larger of an explicitly set height and the tallest ascent plus descent, rounded
			// up: ascent 10.8 and descent 3.6 give 15.
			get { return Math.Max(lineHeight, (int)Math.Ceiling(Ascent + Descent)); }
			set { lineHeight = value; }
		}

		internal bool IsEmpty
		{
			// CurrWidth can be set from outside, so a line with only width reserved also counts as
			// not empty.
			get { return Items.Count == 0 && rects.Count == 0 && currWidth == 0; }
		}

		public void AddRect(PDFRect rect)
		{
			rects.Add(rect);
		}

		internal void AddItem(PDFSubText item, float ascent, float descent)
		{
			// The x is recorded before the width is added, so it is the item's left edge.
			Xs.Add(currWidth);
			Items.Add(item);
			currWidth += item.Width;
			// Ascent and descent keep the maximum over all items, so the baseline leaves room for
			// the tallest item.
			Ascent = Math.Max(Ascent, ascent);
			Descent = Math.Max(Descent, descent);
		}

		/// <summary>Each child rect that spans one row takes the line's height.</summary>
		public void AdjustRectHeight()
		{
			// Rects spanning more than one row keep their own height.
			foreach(PDFRect rect in rects)
				if(rect.ShowRow <= 1)
					rect.Height = LineHeight;
		}
	}

	/// <summary>
	/// A box of lines: the page body, a table, a cell or a div. The renderer adds to its current
	/// line; Finished works out its height and RenderPDF draws it on the document's pages. Left is
	/// the offset from its parent's content box.
	/// </summary>
	public class PDFRect
	{
		protected PDFDocument doc;
		private ArrayList lines = new ArrayList();
		private RectStyle rect = new RectStyle();
		private int width, height, left, top;
		private int showCol = 1, showRow = 1;
		private HTMLNode relateNode;

		/// <summary>
		/// One Graphics for measuring is shared by all rects, created on first use inside the lock
		/// in MeasureText.
		/// </summary>
		static Graphics measure;

		public PDFRect(PDFDocument doc, int width, int left)
		{
			this.doc = doc;
			this.width = width;
			this.left = left;
			lines.Add(new PDFTextLine());
		}

		public RectStyle Rect { get { return rect; } }
		public int Width { get { return width; } set { width = value; } }
		public int Height { get { return height; } set { height = value; } }
		public int Left { get { return left; } set { left = value; } }
		public int Top { get { return top; } set { top = value; } }
		public int ShowCol { get { return showCol; } set { showCol = value; } }
		public int ShowRow { get { return showRow; } set { showRow = value; } }
		public HTMLNode RelateNode { get { return relateNode; } set { relateNode = value; } }
		public int Count { get { return lines.Count; } }
		public PDFTextLine this[int index] { get { return (PDFTextLine)lines[index]; } }
		public PDFTextLine CurrLine { get { return (PDFTextLine)lines[lines.Count - 1]; } }

		private int ContentBox
		{
			// Inner width for line breaking: a box 500 wide with side margins of 10 leaves 480.
			get { return width - rect.LeftBorder.Margin - rect.RightBorder.Margin; }
		}

		/// <summary>The width the content needs: the longest line and the side margins.</summary>
		public int ContentWidth
		{
			get
			{
				int widest = 0;
				foreach(PDFTextLine line in lines)
					widest = Math.Max(widest, line.CurrWidth);
				// The side margins are added back, so the result compares with Width.
				return widest + rect.LeftBorder.Margin + rect.RightBorder.Margin;
			}
		}

		public void AdjustContentWidth(int newWidth)
		{
			// Only the height is recomputed; lines already broken keep their breaks.
			width = newWidth;
			Finished();
		}

		/// <summary>Starts a new line unless the current one is still empty.</summary>
		public void NewLine()
		{
			if(!CurrLine.IsEmpty)
				lines.Add(new PDFTextLine());
		}

		public void Finished()
		{
			// Top and bottom margins plus each line's height: margins 5 and 5 with lines of 15 and
			// 20 give 45.
			int h = rect.TopBorder.Margin + rect.BottomBorder.Margin;
			foreach(PDFTextLine line in lines)
				h += line.LineHeight;
			height = h;
		}

		#region adding content
		public void AddText(string text, FontStyle font, bool wrap, PDFAnchor anchor)
		{
			// A line's alignment comes from the font of the first run placed on it.
			if(CurrLine.IsEmpty)
				CurrLine.Align = font.Align;
			// Split on single spaces, so a run of spaces yields empty words; these become a lone "
			// " below, and only an empty last word is dropped.
			string[] words = wrap ? text.Split(' ') : new string[] { text };
			for(int i = 0; i < words.Length; i++)
			{
				// Each word but the last gets its space back, so the words can later be joined
				// into one run.
				string word = words[i] + (i < words.Length - 1 ? " " : "");
				if(word.Length == 0)
					continue;
				// Measured without the trailing space; the space's width is added separately
				// below.
				int w = MeasureText(word.TrimEnd(), font);
				// Breaks only when the current line holds something, so a word wider than the box
				// still goes alone on a line.
				if(CurrLine.CurrWidth + w > ContentBox && !CurrLine.IsEmpty)
				{
					NewLine();
					CurrLine.Align = font.Align;
				}
				// Unwrapped text too wide for the box is retried as wrapped when it contains a
				// space after its first character.
				if(!wrap && w > ContentBox && words.Length == 1 && text.IndexOf(' ') > 0)
				{
					AddText(text, font, true, anchor);
					return;
				}
				// A space is counted as a quarter of the drawn size, rounded up: 3 points at 12
				// pt.
				if(word.EndsWith(" "))
					w += (int)Math.Ceiling(font.DrawSize / 4);
				// Ascent is 0.9 of the drawn size plus the superscript raise and descent is 0.3 of
				// it: 12 pt plain text gives 10.8 and 3.6.
				CurrLine.AddItem(new PDFSubText(word, w, font, ContentType.Text, anchor), font.DrawSize * 0.9f + Shift(font), font.DrawSize * 0.3f);
				// The anchor goes on the first word only.
				anchor = null;
			}
		}

		public void AddImage(ImageStyle image, FontStyle font, PDFAnchor anchor)
		{
			// Unreadable images add nothing.
			if(image.Image == null)
				return;
			int w = image.Width, h = image.Height;
			// Too wide images are scaled down to the box keeping the ratio: 800×400 in a 480 box
			// gives 480×240.
			if(w > ContentBox)
			{
				h = h * ContentBox / w;
				w = ContentBox;
			}
			if(CurrLine.CurrWidth + w > ContentBox && !CurrLine.IsEmpty)
				NewLine();
			// Written back so rendering draws the scaled size.
			image.Width = w;
			image.Height = h;
			PDFSubText item = new PDFSubText(image, w, font, ContentType.Image, anchor);
			PDFImageObject imageObject = new PDFImageObject(image.Image, image.Data);
			// Registered with the document; Render finds its /Im number from its position in
			// doc.Images.
			doc.AddImage(imageObject);
			item.ImageObject = imageObject;
			// The image's whole height sits above the baseline, with no descent.
			CurrLine.AddItem(item, h, 0);
		}

		public void AddLine(LineStyle line)
		{
			// The rule's width counts its left offset too; no line break is checked for rules.
			PDFSubText item = new PDFSubText(line, (int)(line.Left + line.Width), null, ContentType.Line, null);
			CurrLine.AddItem(item, line.Height + 4, 4);
		}

		public void AddForm(HTMLForm form)
		{
			// Hidden fields take no room and draw nothing.
			if(form.Type == FormFieldType.Hidden)
				return;
			if(CurrLine.CurrWidth + form.Width > ContentBox && !CurrLine.IsEmpty)
				NewLine();
			// 4 extra points leave a gap around the control; DrawForm shifts it right by 2.
			CurrLine.AddItem(new PDFSubText(form, form.Width + 4, null, ContentType.Form, null), form.Height, 3);
		}

		static float Shift(FontStyle font)
		{
			// Only superscript is raised, by 0.35 of the full size (4.2 at 12 pt); subscript is
			// lowered in DrawItem.
			return font.Raise == RaiseType.Sup ? font.FontSize * 0.35f : 0;
		}

		/// <summary>Width in points of the text in the style's font (GDI+ metrics).</summary>
		static int MeasureText(string text, FontStyle style)
		{
			// The lock keeps calls from different threads off the shared Graphics at the same
			// time.
			lock(typeof(PDFRect))
			{
				if(measure == null)
					measure = Graphics.FromImage(new Bitmap(1, 1));
				System.Drawing.FontStyle gdiStyle = (style.IsBold ? System.Drawing.FontStyle.Bold : 0) | (style.IsItalic ? System.Drawing.FontStyle.Italic : 0);
				// GDI+ measures in pixels at the Graphics' DpiX and the result is turned into
				// points: 96 px at 96 dpi is 72 pt. GenericTypographic leaves out GDI+'s extra
				// padding.
				using(Font font = new Font(style.FontName, Math.Max(1f, style.DrawSize), gdiStyle, GraphicsUnit.Point))
					return (int)Math.Ceiling(measure.MeasureString(text, font, PointF.Empty, StringFormat.GenericTypographic).Width * 72 / measure.DpiX);
			}
		}
		#endregion

		#region rendering
		public void RenderPDF()
		{
			Render(left, top);
		}

		/// <summary>Draws the box at x, y (from the top left of the first page).</summary>
		protected void Render(float x, float y)
		{
			// The background goes first so borders and content paint over it.
			if(rect.BgColor != Color.Empty)
				Fill(x, y, width, height, rect.BgColor);
			// Each border is a filled strip inside the box's edge, as wide as the side's Width.
			DrawBorder(rect.TopBorder, x, y, width, rect.TopBorder.Width);
			DrawBorder(rect.BottomBorder, x, y + height - rect.BottomBorder.Width, width, rect.BottomBorder.Width);
			DrawBorder(rect.LeftBorder, x, y, rect.LeftBorder.Width, height);
			DrawBorder(rect.RightBorder, x + width - rect.RightBorder.Width, y, rect.RightBorder.Width, height);

			// Content starts inside the top and left margins.
			float lineTop = y + rect.TopBorder.Margin;
			float contentLeft = x + rect.LeftBorder.Margin;
			foreach(PDFTextLine line in lines)
			{
				float offset = 0;
				// Right and center alignment shift the whole line within the content box; the
				// shift is clamped at 0, so an overflowing line starts at the left.
				if(line.Align == Alignment.Right)
					offset = ContentBox - line.CurrWidth;
				else if(line.Align == Alignment.Center)
					offset = (ContentBox - line.CurrWidth) / 2f;
				offset = Math.Max(0, offset);
				// Items stand on a baseline that leaves the line's tallest ascent above it.
				float baseline = lineTop + line.Ascent;
				for(int i = 0; i < line.Items.Count; i++)
				{
					// the words of one run go out together, so a viewer spaces them with its own font
					PDFSubText item = (PDFSubText)line.Items[i];
					int j = i;
					// Following text items with no link and an equal FontStyle are appended to
					// this one and drawn as one string; i then jumps past them.
					while(item.Type == ContentType.Text && j + 1 < line.Items.Count && ((PDFSubText)line.Items[j + 1]).Type == ContentType.Text
						&& ((PDFSubText)line.Items[j + 1]).LinkObject == null && ((PDFSubText)line.Items[j + 1]).Style.Equals(item.Style))
					{
						j++;
						item.Content = (string)item.Content + (string)((PDFSubText)line.Items[j]).Content;
						item.Width += ((PDFSubText)line.Items[j]).Width;
					}
					// The merged run starts at the x of its first item.
					DrawItem(item, contentLeft + offset + (int)line.Xs[i], baseline, lineTop);
					i = j;
				}
				// Child rects are placed at their own Left within the content box plus the line's
				// shift, with their top at the line's top.
				for(int i = 0; i < line.SubCount; i++)
					line.SubRect(i).Render(contentLeft + offset + line.SubRect(i).Left, lineTop);
				lineTop += line.LineHeight;
			}
		}

		private void DrawItem(PDFSubText item, float x, float baseline, float lineTop)
		{
			// A drawn anchor records its page and its top relative to that page, which
			// PDFDestination later points at.
			PDFAnchor anchor = item.LinkObject as PDFAnchor;
			if(anchor != null)
			{
				float ay = lineTop;
				anchor.Page = PageAt(ref ay, 0);
				anchor.Top = ay;
			}
			switch(item.Type)
			{
				case ContentType.Text:
					FontStyle font = (FontStyle)item.Style;
					float size = font.DrawSize;
					// Superscript is lifted by Shift and subscript dropped 0.2 of the full size
					// below the baseline.
					float by = baseline - Shift(font) + (font.Raise == RaiseType.Sub ? font.FontSize * 0.2f : 0);
					// The highlight covers 0.9 of the size above the baseline and 0.3 below.
					if(font.BgColor != Color.Empty)
						Fill(x, by - size * 0.9f, item.Width, size * 1.2f, font.BgColor);
					float py = by;
					PDFPageObject page = PageAt(ref py, 0);
					// Font resource names count from 1: font index 0 is /F1.
					int fontIndex = doc.GetFontIndex(font) + 1;
					// PDF y grows upward, so the page-relative top-down y is flipped against
					// PageHeight.
					page.Content.AppendFormat(CultureInfo.InvariantCulture, "BT /F{0} {1:0.##} Tf {2} rg {3:0.##} {4:0.##} Td ({5}) Tj ET\n",
						fontIndex, size, PDFColor.FromColor(font.FontColor), x, doc.PageHeight - py, PDFEncoder.PDFStringEncoder(((string)item.Content)));
					// The underline sits 0.12 of the size below the baseline, size/18 thick but at
					// least 0.5, and is as long as the text without its trailing space.
					if(font.IsUnderLine)
						Fill(x, by + size * 0.12f, MeasureText(((string)item.Content).TrimEnd(), font), Math.Max(0.5f, size / 18), font.FontColor);
					Link(font.Link, x, by - size * 0.9f, item.Width, size * 1.2f);
					break;
				case ContentType.Image:
					ImageStyle image = (ImageStyle)item.Content;
					float iy = baseline;
					// The page is chosen with the image's height; cm scales the unit square to
					// width × height with its bottom left on the baseline.
					PDFPageObject imagePage = PageAt(ref iy, image.Height);
					// Image resource names count from 1 by position in doc.Images.
					imagePage.Content.AppendFormat(CultureInfo.InvariantCulture, "q {0} 0 0 {1} {2:0.##} {3:0.##} cm /Im{4} Do Q\n",
						image.Width, image.Height, x, doc.PageHeight - iy, doc.Images.IndexOf(item.ImageObject) + 1);
					Link(((FontStyle)item.Style).Link, x, baseline - image.Height, image.Width, image.Height);
					break;
				case ContentType.Line:
					LineStyle rule = (LineStyle)item.Content;
					// The rule's top lies its height above the baseline, offset by its Left.
					Fill(x + rule.Left, baseline - rule.Height, rule.Width, rule.Height, rule.LineColor);
					break;
				case ContentType.Form:
					// The control's top lies its height above the baseline.
					DrawForm((HTMLForm)item.Content, x + 2, baseline - ((HTMLForm)item.Content).Height);
					break;
			}
		}

		/// <summary>
		/// The control's box and a widget field: text fields and lists hold their value (the viewer
		/// draws it), buttons and check boxes show their caption or mark in the page.
		/// </summary>
		private void DrawForm(HTMLForm form, float x, float y)
		{
			// Checkbox, radio, submit and reset become button fields; the other types are text or
			// choice fields.
			bool button = form.Type == FormFieldType.CheckBox || form.Type == FormFieldType.Radio || form.Type == FormFieldType.Submit || form.Type == FormFieldType.Reset;
			Fill(x, y, form.Width, form.Height, Color.Gray);
			// Only buttons wider than 12 (submit and reset) get a grey face; checkboxes, radios
			// and text fields are white.
			Fill(x + 1, y + 1, form.Width - 2, form.Height - 2, button && form.Width > 12 ? Color.LightGray : Color.White);
			int fontIndex = doc.GetFontIndex(new FontStyle(HTMLTree.defaultFontName, 10, Color.Black, Color.Empty)) + 1;
			// A checked box or radio shows "x"; other controls show their value.
			string shown = form.Type == FormFieldType.CheckBox || form.Type == FormFieldType.Radio ? (form.Checked ? "x" : "") : form.Value;
			// The caption's baseline is 4 points above the control's bottom.
			float top = y, py = y + form.Height - 4;
			PDFPageObject page = PageAt(ref py, 0);
			// Only buttons draw text in the page; text and choice fields leave it to the viewer
			// through V and DA.
			if(button && shown.Length > 0)
				page.Content.AppendFormat(CultureInfo.InvariantCulture, "BT /F{0} 10 Tf 0 g {1:0.##} {2:0.##} Td ({3}) Tj ET\n",
					fontIndex, x + 3, doc.PageHeight - py, PDFEncoder.PDFStringEncoder(shown));
			// The widget's page comes from the control's top and height.
			page = PageAt(ref top, form.Height);
			PDFObject field = new PDFObject();
			field.AddAttribute("Type");
			field.AddAttribute("Annot");
			field.AddAttribute("Subtype");
			field.AddAttribute("Widget");
			field.AddAttribute("FT");
			// Field type by PDF name: Btn for buttons, Ch for select, Tx for text.
			field.AddAttribute(button ? "Btn" : form.Type == FormFieldType.Select ? "Ch" : "Tx");
			// Flag 65536 is the PDF pushbutton flag, so submit and reset are not checkboxes.
			if(form.Type == FormFieldType.Submit || form.Type == FormFieldType.Reset)
				field.AddAttribute("Ff", "65536");
			field.AddAttribute("T", "(" + PDFEncoder.PDFStringEncoder(form.Name) + ")");
			if(!button)
				field.AddAttribute("V", "(" + PDFEncoder.PDFStringEncoder(form.Value) + ")");
			// Flag 8192 is the PDF password flag.
			if(form.Type == FormFieldType.Password)
				field.AddAttribute("Ff", "8192");
			// Rect runs from bottom left to top right in flipped page coordinates.
			field.AddAttribute("Rect", String.Format(CultureInfo.InvariantCulture, "[{0:0.##} {1:0.##} {2:0.##} {3:0.##}]", x, doc.PageHeight - top - form.Height, x + form.Width, doc.PageHeight - top));
			// F 4 is the annotation's print flag.
			field.AddAttribute("F", "4");
			field.AddAttribute("DA", String.Format("(/F{0} 10 Tf 0 g)", fontIndex));
			doc.PDFObjectList.Add(field);
			// The object number is the field's 1-based position in the list, so it must be set
			// after Add.
			field.ObjectIndex = doc.PDFObjectList.Count;
			page.AddAnnot(field);
			// The field is listed in the document's form as well as on its page.
			doc.ArcoForm.AddField(field);
		}

		/// <summary>A link annotation over the box: a URL, or "#id" to the anchor with that id.</summary>
		private void Link(string url, float x, float y, float w, float h)
		{
			// Null or blank links make no annotation.
			if(url == null || url.Trim().Length == 0)
				return;
			PDFPageObject page = PageAt(ref y, h);
			PDFObject link;
			if(url.StartsWith("#"))
			{
				// "#id" is looked up among the document's anchors; an unknown id makes no link.
				int index = doc.Anchors.IndexOf(url.Substring(1));
				if(index == -1)
					return;
				link = doc.CreateGoToLinkObj();
				link.AddAttribute("Dest", new PDFDestination(doc, doc.Anchors[index]));
			}
			else
			{
				// The URL object is created before the link object that goes on the page.
				doc.CreateLinkURLObj(url);
				link = doc.CreateLinkObj();
			}
			link.AddAttribute("Rect", String.Format(CultureInfo.InvariantCulture, "[{0:0.##} {1:0.##} {2:0.##} {3:0.##}]", x, doc.PageHeight - y - h, x + w, doc.PageHeight - y));
			page.AddAnnot(link);
		}

		/// <summary>A GoTo destination, written once the anchor has been drawn.</summary>
		private class PDFDestination : PDFSubObject
		{
			private PDFDocument doc;
			private PDFAnchor anchor;

			public PDFDestination(PDFDocument doc, PDFAnchor anchor)
			{
				this.doc = doc;
				this.anchor = anchor;
			}

			protected override string Dictionary(string extra)
			{
				// An anchor never drawn has no page, and the link then goes to the first page.
				PDFPageObject page = anchor.Page != null ? anchor.Page : doc.Pages[0];
				// /XYZ with left 0 and top at the anchor's flipped y; zoom 0.
				return String.Format(CultureInfo.InvariantCulture, "[{0} 0 R /XYZ 0 {1:0.##} 0]", page.ObjectIndex, doc.PageHeight - anchor.Top);
			}
		}

		private void Fill(float x, float y, float w, float h, Color color)
		{
			Fill(x, y, w, h, PDFColor.FromColor(color));
		}

		private void Fill(float x, float y, float w, float h, PDFColor color)
		{
			// y is top-down from the first page; PageAt makes it page-relative, then it becomes
			// the bottom-left corner: page height 842, y 100 and h 20 give 722.
			PDFPageObject page = PageAt(ref y, h);
			page.Content.AppendFormat(CultureInfo.InvariantCulture, "{0} rg {1:0.##} {2:0.##} {3:0.##} {4:0.##} re f\n",
				color, x, doc.PageHeight - y - h, w, h);
		}

		private void DrawBorder(RectSide side, float x, float y, float w, float h)
		{
			// Any style other than NONE or HIDDEN is drawn as a solid fill.
			if(side.Width > 0 && side.Type != BorderType.NONE && side.Type != BorderType.HIDDEN)
				Fill(x, y, w, h, side.Color);
		}

		/// <summary>
		/// The page that holds y (from the top of the first page), with y made relative to it. Content
		/// that fits the page height stays on the first page; longer content goes on the following
		/// pages, ContentHeight each.
		/// </summary>
		protected PDFPageObject PageAt(ref float y, float h)
		{
			// What ends within the page height stays on page 0; anything else goes on page y /
			// ContentHeight. With page height 842 and content height 800, y 900 falls on page 1.
			int index = y + h <= doc.PageHeight ? 0 : (int)(y / doc.ContentHeight);
			// Missing pages are created on demand.
			while(doc.Pages.PageCount <= index)
				doc.Pages.NewPage();
			// On later pages y is shifted by the pages before and 15 points down: y 900 becomes
			// 900 − 800 + 15 = 115.
			if(index > 0)
				y = y - index * doc.ContentHeight + 15;
			return doc.Pages[index];
		}
		#endregion
	}
}
