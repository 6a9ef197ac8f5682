/*
 * Turns an HTML string into a full RTF document in one pass inside the constructor. The HTML is
 * parsed under an XML root element and walked recursively; elements append control words to _body,
 * while fonts and colours collect into lists. The header with the font and colour tables is built
 * from those lists afterwards, so it is written last and placed before the body. The fields from
 * _paropen to _prefix hold the state of the current paragraph; each block element saves and
 * restores it around its children, and each table row sets _intable for its cells.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Globalization;
using System.Text;
using System.Xml;
using RTE.Impl;

namespace RTE.Convertor.RTF
{
	/// <summary>
	/// Converts HTML into a complete RTF document: paragraphs, line breaks, headings, bold, italic,
	/// underline, strike, sub/superscript, font face/size/colour, lists and simple tables.
	/// Characters outside ASCII are written as \'xx (Windows-1252) or \uN? escapes.
	/// </summary>
	public class HTML2RTF
	{
		/// <summary>
		/// Commas on both ends let IndexOf("," + tag + ",") match whole tag names only; everything
		/// inside a skipped tag is dropped.
		/// </summary>
		const string const_skiptags = ",head,title,script,style,img,object,iframe,select,textarea,button,input,";
		const string const_blocktags = ",p,div,h1,h2,h3,h4,h5,h6,blockquote,pre,address,center,ul,ol,dl,dt,dd,hr,form,fieldset,";
		static readonly Encoding ansi = Encoding.GetEncoding(1252, EncoderFallback.ExceptionFallback, DecoderFallback.ExceptionFallback);

		private StringBuilder _body = new StringBuilder();
		private ArrayList _fonts = new ArrayList();
		private ArrayList _colors = new ArrayList();
		private bool _paropen;
		/// <summary>
		/// Starts true, so whitespace at the start of a paragraph is dropped.
		/// </summary>
		private bool _space = true;
		/// <summary>
		/// Left indent in twips, the unit of \li; 360 is a quarter inch.
		/// </summary>
		private int _indent;
		private string _align = "";
		private bool _intable;
		private bool _pre;
		/// <summary>
		/// List marker, written once at the start of the next paragraph that opens.
		/// </summary>
		private string _prefix;
		private StringBuilder _rtf;

		public HTML2RTF(string html)
		{
			// Arial is font 0, the default that \deff0 and \f0 refer to.
			_fonts.Add("Arial");
			XmlDocument doc = new XmlDocument();
			XmlElement root = doc.CreateElement("root");
			doc.AppendChild(root);
			SafeHtmlParser.ParseHtml(root, html == null ? "" : html);
			WriteChildren(root);
			// Ends the last paragraph, if one is still open.
			CloseParagraph();

			_rtf = new StringBuilder(@"{\rtf1\ansi\ansicpg1252\deff0{\fonttbl");
			for (int i = 0; i < _fonts.Count; i++)
				_rtf.Append(@"{\f").Append(i).Append(@"\fnil ").Append(_fonts[i]).Append(";}");
			// The table starts with an empty entry, so colour 0 is the default and ColorIndex
			// returns indices from 1.
			_rtf.Append(@"}{\colortbl ;");
			foreach (Color c in _colors)
				_rtf.Append(@"\red").Append(c.R).Append(@"\green").Append(c.G).Append(@"\blue").Append(c.B).Append(";");
			_rtf.Append("}\r\n").Append(@"\uc1\f0\fs20 ").Append(_body).Append("}");
		}

		/// <summary>The RTF document.</summary>
		public StringBuilder RTF
		{
			get { return _rtf; }
		}

		private void WriteChildren(XmlNode node)
		{
			// Comments and other node types are skipped.
			foreach (XmlNode child in node.ChildNodes)
			{
				if (child.NodeType == XmlNodeType.Element)
					WriteElement((XmlElement)child);
				else if (child.NodeType == XmlNodeType.Text || child.NodeType == XmlNodeType.CDATA
					|| child.NodeType == XmlNodeType.Whitespace || child.NodeType == XmlNodeType.SignificantWhitespace)
					WriteText(child.Value);
			}
		}

		private void WriteElement(XmlElement e)
		{
			string tag = e.LocalName.ToLower();
			if (const_skiptags.IndexOf("," + tag + ",") != -1) return;

			switch (tag)
			{
				// A line break inside the paragraph; following whitespace is dropped.
				case "br":
					OpenParagraph();
					_body.Append(@"\line ");
					_space = true;
					return;
				case "table":
					// Every tr under the table, nested tables' rows included, becomes a row in
					// document order; nothing else of the table is written.
					CloseParagraph();
					foreach (XmlElement tr in e.SelectNodes(".//tr"))
						WriteRow(tr);
					return;
				case "span":
					// Only an empty inline-block span becomes a tab; other spans fall through as
					// plain inline elements.
					if (GetStyle(e, "display") != "inline-block" || e.HasChildNodes) break;
					OpenParagraph();
					_body.Append(@"\tab ");
					_space = false;
					return;
				case "li":
					CloseParagraph();
					XmlElement list = e.ParentNode as XmlElement;
					if (list != null && list.LocalName.ToLower() == "ol")
					{
						// An ol item is numbered 1 plus its earlier li siblings: the third item
						// gets "3.".
						int n = 1;
						for (XmlNode s = e.PreviousSibling; s != null; s = s.PreviousSibling)
							if (s.NodeType == XmlNodeType.Element && s.LocalName.ToLower() == "li") n++;
						_prefix = n + @".\tab ";
					}
					else
						_prefix = @"\bullet\tab ";
					break;
			}

			// li counts as a block besides the listed tags.
			bool block = tag == "li" || const_blocktags.IndexOf("," + tag + ",") != -1;
			// Saved so the element's changes end with it.
			string oldalign = _align;
			int oldindent = _indent;
			bool oldpre = _pre;
			if (block)
			{
				CloseParagraph();
				// The align attribute and text-align are joined and checked by prefix; an
				// unrecognised value keeps the inherited alignment.
				string align = (e.GetAttribute("align") + GetStyle(e, "text-align")).ToLower();
				if (tag == "center" || align.StartsWith("center")) _align = @"\qc";
				else if (align.StartsWith("right")) _align = @"\qr";
				else if (align.StartsWith("justify")) _align = @"\qj";
				else if (align.StartsWith("left")) _align = "";
				// From the margin shorthand the left value is taken: the 4th of four, the only one
				// of one, otherwise the 2nd.
				string[] margin = GetStyle(e, "margin").Split(new char[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
				// Lists, blockquote and dd add 360 twips per nesting; other blocks add their left
				// margin in twips (10pt is 20 half points, so 200 twips).
				if (tag == "ul" || tag == "ol" || tag == "blockquote" || tag == "dd") _indent += 360;
				else if (margin.Length > 0) _indent += HalfPoints(margin[margin.Length == 4 ? 3 : margin.Length == 1 ? 0 : 1]) * 10;
				if (tag == "pre") _pre = true;
			}

			string format = GetFormat(e, tag);
			if (format.Length > 0)
			{
				// Inline formatting needs an open paragraph before its group; a block's paragraph
				// opens later, inside the group.
				if (!block) OpenParagraph();
				_body.Append("{").Append(format).Append(" ");
			}
			// A rule becomes a bottom border on a paragraph.
			if (tag == "hr")
			{
				OpenParagraph();
				_body.Append(@"\brdrb\brdrs\brdrw10 ");
			}
			WriteChildren(e);
			// The paragraph ends before the group's closing brace, so the formatting covers it.
			if (block) CloseParagraph();
			if (format.Length > 0)
				_body.Append("}");
			if (block)
			{
				// The saved state comes back, and an unused list marker is dropped so it cannot
				// leak into a later paragraph.
				CloseParagraph();
				_align = oldalign;
				_indent = oldindent;
				_pre = oldpre;
				_prefix = null;
			}
		}

		/// <summary>
		/// Character formatting of an element: its tag, the font attributes and the inline style.
		/// </summary>
		private string GetFormat(XmlElement e, string tag)
		{
			StringBuilder f = new StringBuilder();
			switch (tag)
			{
				// \fs is in half points: h1 at 48 is 24 pt.
				case "b": case "strong": case "th": case "dt": f.Append(@"\b"); break;
				case "i": case "em": case "cite": case "var": f.Append(@"\i"); break;
				case "u": case "ins": f.Append(@"\ul"); break;
				case "s": case "strike": case "del": f.Append(@"\strike"); break;
				case "sub": f.Append(@"\sub"); break;
				case "sup": f.Append(@"\super"); break;
				case "code": case "tt": case "kbd": case "pre": f.Append(@"\f").Append(FontIndex("Courier New")); break;
				case "h1": f.Append(@"\b\fs48"); break;
				case "h2": f.Append(@"\b\fs36"); break;
				case "h3": f.Append(@"\b\fs28"); break;
				case "h4": f.Append(@"\b\fs24"); break;
				case "h5": f.Append(@"\b\fs20"); break;
				case "h6": f.Append(@"\b\fs16"); break;
				case "a": f.Append(@"\ul"); break;
			}
			if (tag == "font")
			{
				string size = e.GetAttribute("size").Trim();
				int n;
				// HTML font sizes 1 to 7 map to half points: size 3 gives \fs24, 12 pt.
				if (int.TryParse(size, out n) && n >= 1 && n <= 7)
					f.Append(@"\fs").Append(new int[] { 16, 20, 24, 28, 36, 48, 72 }[n - 1]);
			}
			string face = e.GetAttribute("face");
			if (face.Length == 0) face = GetStyle(e, "font-family");
			if (face.Length > 0)
				f.Append(@"\f").Append(FontIndex(face.Split(',')[0].Trim().Trim('\'', '"')));
			string color = e.GetAttribute("color");
			if (color.Length == 0) color = GetStyle(e, "color");
			// 0 means the value was missing or not a colour, and no control word is written.
			int ci = ColorIndex(color);
			if (ci > 0) f.Append(@"\cf").Append(ci);
			ci = ColorIndex(GetStyle(e, "background-color"));
			if (ci > 0) f.Append(@"\highlight").Append(ci);
			int hp = HalfPoints(GetStyle(e, "font-size"));
			if (hp > 0) f.Append(@"\fs").Append(hp);
			string weight = GetStyle(e, "font-weight").ToLower();
			// Control words are appended in this order, and in RTF a later one overrides an
			// earlier one, so style values win over the tag's defaults.
			if (weight == "bold" || weight == "bolder" || weight == "700" || weight == "800" || weight == "900") f.Append(@"\b");
			else if (weight == "normal") f.Append(@"\b0");
			if (GetStyle(e, "font-style").ToLower() == "italic") f.Append(@"\i");
			string deco = GetStyle(e, "text-decoration").ToLower();
			if (deco.IndexOf("underline") != -1) f.Append(@"\ul");
			if (deco.IndexOf("line-through") != -1) f.Append(@"\strike");
			return f.ToString();
		}

		private void WriteRow(XmlElement tr)
		{
			ArrayList cells = new ArrayList();
			foreach (XmlNode c in tr.ChildNodes)
				if (c.NodeType == XmlNodeType.Element && (c.LocalName.ToLower() == "td" || c.LocalName.ToLower() == "th"))
					cells.Add(c);
			if (cells.Count == 0) return;
			// Each row is its own table definition; cell contents follow the definition.
			_body.Append(@"\trowd\trgaph108");
			// 9000 twips are shared evenly: three cells end at 3000, 6000 and 9000.
			int width = 9000 / cells.Count;
			for (int i = 1; i <= cells.Count; i++)
				_body.Append(@"\clbrdrt\brdrs\clbrdrl\brdrs\clbrdrb\brdrs\clbrdrr\brdrs\cellx").Append(i * width);
			_body.Append("\r\n");
			bool oldintable = _intable;
			// Makes OpenParagraph add \intbl for the cells' paragraphs.
			_intable = true;
			foreach (XmlElement cell in cells)
			{
				string format = GetFormat(cell, cell.LocalName.ToLower());
				OpenParagraph();
				if (format.Length > 0) _body.Append("{").Append(format).Append(" ");
				WriteChildren(cell);
				if (format.Length > 0) _body.Append("}");
				// Opens a paragraph even for an empty cell, so \cell always follows \pard\intbl.
				OpenParagraph();
				_body.Append("\\cell\r\n");
				// \cell ends the cell's paragraph, so no \par is written for it.
				_paropen = false;
			}
			_intable = oldintable;
			_body.Append("\\row\r\n");
		}

		private void OpenParagraph()
		{
			// Opening is idempotent: a paragraph that is already open is left as it is.
			if (_paropen) return;
			_body.Append(@"\pard");
			if (_intable) _body.Append(@"\intbl");
			if (_indent > 0) _body.Append(@"\li").Append(_indent);
			_body.Append(_align).Append(" ");
			_paropen = true;
			// Whitespace right after the paragraph's start is dropped.
			_space = true;
			// The list marker goes out once, on the first paragraph after it is set.
			if (_prefix != null)
			{
				_body.Append(_prefix);
				_prefix = null;
			}
		}

		private void CloseParagraph()
		{
			if (!_paropen) return;
			_body.Append("\\par\r\n");
			_paropen = false;
		}

		private void WriteText(string text)
		{
			// Outside pre, whitespace runs other than no-break spaces collapse to one space, and
			// none is kept after a previous space or a paragraph's start.
			if (!_pre)
			{
				StringBuilder sb = new StringBuilder();
				foreach (char c in text)
				{
					if (char.IsWhiteSpace(c) && c != '\u00a0')
					{
						if (_space) continue;
						sb.Append(' ');
						_space = true;
					}
					else
					{
						sb.Append(c);
						_space = false;
					}
				}
				text = sb.ToString();
				// A lone space between paragraphs would only open an empty one, so it is dropped.
				if (text.Length == 0 || (!_paropen && text == " ")) return;
			}
			OpenParagraph();
			foreach (char c in text)
			{
				// Backslash and braces are RTF syntax and must be escaped.
				if (c == '\\' || c == '{' || c == '}') _body.Append('\\').Append(c);
				else if (c == '\n') _body.Append(@"\line ");
				else if (c == '\r') continue;
				else if (c == '\t') _body.Append(@"\tab ");
				else if (c == '\u00a0') _body.Append(@"\~");
				else if (c < 128) _body.Append(c);
				else
				{
					// A character with one byte in 1252 becomes \'xx in hex: é gives \'e9.
					byte[] b = null;
					try { b = ansi.GetBytes(new char[] { c }); }
					catch (EncoderFallbackException) { }
					if (b != null && b.Length == 1)
						_body.Append(@"\'").Append(b[0].ToString("x2"));
					else
						_body.Append(@"\u").Append((int)(short)c).Append('?');
				}
			}
		}

		private int FontIndex(string name)
		{
			// Names are matched exactly, case included; a new name goes at the end and
			// ArrayList.Add returns its index.
			int i = _fonts.IndexOf(name);
			if (i == -1) i = _fonts.Add(name);
			return i;
		}

		/// <summary>Index in the colour table (1-based; 0 when the value is not a colour).</summary>
		private int ColorIndex(string value)
		{
			value = value.Trim();
			if (value.Length == 0) return 0;
			Color c;
			try
			{
				// rgb(r,g,b) is read from integer parts; missing or bad parts throw and give 0.
				if (value.StartsWith("rgb(", StringComparison.OrdinalIgnoreCase))
				{
					string[] p = value.Substring(4).TrimEnd(')').Split(',');
					c = Color.FromArgb(int.Parse(p[0]), int.Parse(p[1]), int.Parse(p[2]));
				}
				else
				{
					// Short hex is doubled out: #abc becomes #aabbcc.
					if (value.Length == 4 && value[0] == '#')
						value = "#" + value[1] + value[1] + value[2] + value[2] + value[3] + value[3];
					c = ColorTranslator.FromHtml(value);
				}
			}
			catch (Exception)
			{
				return 0;
			}
			// Empty or fully transparent colours are treated as no colour.
			if (c.IsEmpty || c.A == 0) return 0;
			// Rebuilt from RGB only, so a named colour and the same hex value share one table
			// entry.
			c = Color.FromArgb(c.R, c.G, c.B);
			int i = _colors.IndexOf(c);
			if (i == -1) i = _colors.Add(c);
			return i + 1;
		}

		/// <summary>A CSS font size (pt, px or em) in half points; 0 when not understood.</summary>
		private static int HalfPoints(string size)
		{
			size = size.Trim().ToLower();
			double factor;
			// Half points per unit: pt × 2, px × 1.5, em × 20 (1 em taken as 10 pt); other units
			// or bare numbers give 0.
			if (size.EndsWith("pt")) factor = 2;
			else if (size.EndsWith("px")) factor = 1.5;
			else if (size.EndsWith("em")) factor = 20;
			else return 0;
			double v;
			// Parsed with the invariant culture: "10.5pt" gives 21.
			if (!double.TryParse(size.Substring(0, size.Length - 2), NumberStyles.Float, CultureInfo.InvariantCulture, out v)) return 0;
			return (int)Math.Round(v * factor);
		}

		/// <summary>The value of one declaration of the element's style attribute, or "".</summary>
		private static string GetStyle(XmlElement e, string name)
		{
			// The first declaration with that name wins; the name compares lowercased, so it must
			// be passed lowercase.
			foreach (string decl in e.GetAttribute("style").Split(';'))
			{
				int p = decl.IndexOf(':');
				if (p != -1 && decl.Substring(0, p).Trim().ToLower() == name)
					return decl.Substring(p + 1).Trim();
			}
			return "";
		}
	}
}
