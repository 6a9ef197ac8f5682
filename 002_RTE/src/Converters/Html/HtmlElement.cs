/*
 * Turns XML nodes into a tree of element objects and maps their CSS onto layout styles.
 * CreateFromXmlNode picks a subclass by tag name through reflection, and text nodes become PCDATA.
 * ParseStyle splits a style attribute into a table keyed by lowercase property name, and
 * CheckChildStyle copies inheritable entries down the tree. The Set*Style methods then copy the
 * properties they recognise from such a table onto layout style objects, using shared parsers that
 * give lengths in pixels and font sizes in points. Output writes the tree back as HTML, encoding
 * attribute values and text.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Web;
using System.Xml;
using RTE.Converters.LayoutSystem;

namespace RTE.Converters.Html
{
	/// <summary>
	/// Base of the Elem_* classes: one HTML element read from an XmlNode, turned into a layout
	/// DocumentItem, or written back as HTML.
	/// </summary>
	internal abstract class HtmlElement
	{
		/// <summary>
		/// Lowercased, so the reflection lookup and the void-tag test in Output both match
		/// lowercase names.
		/// </summary>
		public string Tag;
		public OutputFormat OutputFormat = OutputFormat.Inline;
		/// <summary>
		/// Keys are lowercase property names as ParseStyle writes them; values keep the raw text
		/// until Css trims and lowercases them.
		/// </summary>
		public Hashtable StyleNameValues = new Hashtable();
		public ArrayList ChildNodes = new ArrayList();
		/// <summary>Inline CSS written by Output.</summary>
		public string style;

		// CSS properties a child takes over from its parent (CheckChildStyle).
		static readonly string[] inherited = { "font-family", "font-size", "color", "font-weight", "font-style", "text-align" };

		/// <summary>
		/// Leaves Tag null; the PCDATA constructors reach this one, so text nodes have no tag.
		/// </summary>
		protected HtmlElement()
		{
		}

		protected HtmlElement(XmlNode node)
		{
			Tag = node.Name.ToLower();
		}

		public void Add(HtmlElement child)
		{
			ChildNodes.Add(child);
		}

		/// <summary>
		/// The base creates no layout item; callers must allow null from elements that don't
		/// override this.
		/// </summary>
		public virtual DocumentItem CreateDocumentItem(ItemContainer container)
		{
			return null;
		}

		public virtual Hashtable CreateAttributes()
		{
			return new Hashtable();
		}

		/// <summary>
		/// Maps an element to its Elem_ class (Elem_tag); text becomes PCDATA, anything else an
		/// empty span.
		/// </summary>
		public static HtmlElement CreateFromXmlNode(XmlNode node)
		{
			// Whitespace nodes are kept as PCDATA as well, so spaces between inline elements
			// survive.
			if(node.NodeType == XmlNodeType.Text || node.NodeType == XmlNodeType.CDATA
				|| node.NodeType == XmlNodeType.Whitespace || node.NodeType == XmlNodeType.SignificantWhitespace)
				return new PCDATA(node);
			if(node.NodeType == XmlNodeType.Element)
			{
				// For "<P>" this looks up RTE.Converters.Html.Elem_p; the type found must also
				// have a constructor taking an XmlNode, or CreateInstance throws
				// MissingMethodException.
				Type type = typeof(HtmlElement).Assembly.GetType("RTE.Converters.Html.Elem_" + node.Name.ToLower());
				if(type != null && typeof(HtmlElement).IsAssignableFrom(type))
					return (HtmlElement)Activator.CreateInstance(type, new object[] { node });
			}
			// Comments, processing instructions and tags with no matching class all become an
			// empty span.
			return new Elem_span();
		}

		public static Hashtable ParseStyle(XmlNode node)
		{
			Hashtable result = new Hashtable();
			string css = GetstringAttribute(node, "style");
			if(css == null)
				return result;
			// "Color: Red; font-size:12pt" gives {"color": "Red", "font-size": "12pt"}; a later
			// duplicate replaces an earlier one, and a declaration with no name before its colon
			// is skipped.
			foreach(string decl in css.Split(';'))
			{
				int colon = decl.IndexOf(':');
				if(colon <= 0)
					continue;
				result[decl.Substring(0, colon).Trim().ToLower()] = decl.Substring(colon + 1).Trim();
			}
			return result;
		}

		/// <summary>
		/// Gives each child element the inheritable properties of this element it doesn't set itself.
		/// </summary>
		public void CheckChildStyle()
		{
			// Each child receives its values before it recurses, so a grandchild can inherit
			// through a child that never set the property.
			foreach(HtmlElement child in ChildNodes)
			{
				if(child.StyleNameValues == null)
					child.StyleNameValues = new Hashtable();
				// Only the six names in inherited pass down; background-color or margins, for
				// example, do not.
				foreach(string name in inherited)
					if(StyleNameValues.ContainsKey(name) && !child.StyleNameValues.ContainsKey(name))
						child.StyleNameValues[name] = StyleNameValues[name];
				child.CheckChildStyle();
			}
		}

		public static void AddAttribute(Hashtable attributes, string name, string value)
		{
			attributes[name] = value;
		}

		#region attribute readers
		/// <summary>
		/// Nodes without an attribute collection, such as text nodes, give null just as a missing
		/// attribute does.
		/// </summary>
		public static string GetstringAttribute(XmlNode node, string name)
		{
			if(node.Attributes == null)
				return null;
			XmlAttribute attr = node.Attributes[name];
			return attr == null ? null : attr.Value;
		}

		public static int GetintegerAttribute(XmlNode node, string name, int defaultValue)
		{
			string value = GetstringAttribute(node, name);
			// Percentages fall back to the default; "50px" gives 50 and "1.9" gives 1, since the
			// number is truncated.
			if(value == null || value.IndexOf('%') >= 0)
				return defaultValue;
			float number;
			return ParseNumber(value, out number) ? (int)number : defaultValue;
		}

		public static Alignment GetalignAttribute(XmlNode node, string name)
		{
			return ParseAlign(GetstringAttribute(node, name));
		}

		public static Color GetcolorAttribute(XmlNode node, string name)
		{
			return GetcolorAttribute(node, name, Color.Empty);
		}

		public static Color GetcolorAttribute(XmlNode node, string name, Color defaultValue)
		{
			string value = GetstringAttribute(node, name);
			return value == null ? defaultValue : ParseColor(value, defaultValue);
		}

		/// <summary>
		/// The size of &lt;font size&gt;: 1 to 7, or relative to 3 with + or -, in points.
		/// </summary>
		public static float GetfontsizeAttribute(XmlNode node, string name)
		{
			float[] sizes = { 7.5f, 10, 12, 13.5f, 18, 24, 36 };
			string value = GetstringAttribute(node, name);
			float number;
			if(value == null || !ParseNumber(value, out number))
				return 12;
			// "5" gives index 5, which is 18; "+2" and "5" both land on 5; "-1" gives 2, which is
			// 10; "+9" is clamped to 7, which is 36. A missing or unparseable value gives 12.
			int index = (int)number;
			if(value.Trim().StartsWith("+") || value.Trim().StartsWith("-"))
				index += 3;
			return sizes[Math.Max(1, Math.Min(7, index)) - 1];
		}

		/// <summary>Fixed length in pixels; 0 when absent or a percentage.</summary>
		public static float GetlengthAttribute(XmlNode node, string name)
		{
			string value = GetstringAttribute(node, name);
			float number;
			// No unit conversion happens here, so "10pt" returns 10.
			if(value == null || value.IndexOf('%') >= 0 || !ParseNumber(value, out number))
				return 0;
			return number;
		}
		#endregion

		#region CSS to layout styles
		public static void SetItemStyle(ItemStyle style, Hashtable css)
		{
			if(css == null)
				return;
			string value;
			if((value = Css(css, "font-family")) != null)
				style.FontFamily = value.Split(',')[0].Trim().Trim('\'', '"');
			float size;
			if((value = Css(css, "font-size")) != null && ParseFontSize(value, out size))
				style.FontSize = size;
			if((value = Css(css, "color")) != null)
				style.FontColor = ParseColor(value, style.FontColor);
			if((value = Css(css, "background-color")) != null)
				style.FillColor = ParseColor(value, style.FillColor);
			// Three-character values compare as text, so "700" is bold and "500" is not. Because
			// SetFlag also clears, "normal" removes a bold set earlier.
			if((value = Css(css, "font-weight")) != null)
				style.FontStyle = SetFlag(style.FontStyle, System.Drawing.FontStyle.Bold, value == "bold" || value == "bolder" || value.CompareTo("600") >= 0 && value.Length == 3);
			if((value = Css(css, "font-style")) != null)
				style.FontStyle = SetFlag(style.FontStyle, System.Drawing.FontStyle.Italic, value == "italic" || value == "oblique");
			if((value = Css(css, "text-decoration")) != null)
			{
				// One value sets or clears both flags, so "none" removes underline and strikeout
				// together.
				style.FontStyle = SetFlag(style.FontStyle, System.Drawing.FontStyle.Underline, value.IndexOf("underline") >= 0);
				style.FontStyle = SetFlag(style.FontStyle, System.Drawing.FontStyle.Strikeout, value.IndexOf("line-through") >= 0);
			}
			if((value = Css(css, "text-align")) != null)
				style.Align = ParseAlign(value);
			if((value = Css(css, "float")) != null)
				style.Float = value == "left" ? Floating.Left : value == "right" ? Floating.Right : Floating.None;
			if((value = Css(css, "page-break-before")) != null)
				style.PageBreakBefore = value == "always";
			if((value = Css(css, "page-break-after")) != null)
				style.PageBreakAfter = value == "always";
		}

		public static void SetBoxStyle(BoxStyle style, Hashtable css)
		{
			if(css == null)
				return;
			string value;
			float length;
			// Percentage widths and heights are skipped, so the style keeps its earlier value.
			if((value = Css(css, "width")) != null && value.IndexOf('%') < 0 && ParseLength(value, out length))
				style.Width = length;
			if((value = Css(css, "height")) != null && value.IndexOf('%') < 0 && ParseLength(value, out length))
				style.Height = length;
			float[] box;
			// Sides returns null when neither the shorthand nor any single-side entry is present,
			// so an unset margin or padding is left alone.
			if((box = Sides(css, "margin")) != null)
				style.Margin = new Margin(box[3], box[1], box[0], box[2]);
			if((box = Sides(css, "padding")) != null)
				style.Padding = new Padding(box[3], box[1], box[0], box[2]);
			if((value = Css(css, "border")) != null)
			{
				// For "1px solid red" the width becomes 1, "solid" is skipped and "red" becomes
				// the colour. border-width and border-color are read afterwards, so they override
				// the shorthand.
				if(value == "none" || value == "0")
					style.Border.Width = 0;
				foreach(string part in value.Split(' '))
				{
					if(part.Length == 0)
						continue;
					if(ParseLength(part, out length))
						style.Border.Width = length;
					else if(part != "solid" && part != "dotted" && part != "dashed" && part != "double" && part != "none")
						style.Border.Color = ParseColor(part, style.Border.Color);
				}
			}
			if((value = Css(css, "border-width")) != null && ParseLength(value, out length))
				style.Border.Width = length;
			if((value = Css(css, "border-color")) != null)
				style.Border.Color = ParseColor(value, style.Border.Color);
			if((value = Css(css, "display")) != null)
				style.DisplayInline = value == "inline" || value == "inline-block";
		}

		public static void SetParagraphStyle(ParagraphStyle style, Hashtable css)
		{
			if(css == null)
				return;
			string value;
			float length;
			if((value = Css(css, "text-indent")) != null && ParseLength(value, out length))
				style.FirstLineIndent = length;
			if((value = Css(css, "line-height")) != null && ParseLength(value, out length))
				style.LineHeight = value.EndsWith("px") || value.EndsWith("pt") ? length : length * style.Font.GetHeight();
		}

		public static void SetListStyle(ListStyle style, Hashtable css)
		{
			string value;
			if(css != null && (value = Css(css, "list-style-type")) != null)
			{
				switch(value)
				{
					case "none": style.LeadingSymbol = LeadingSymbol.None; break;
					case "circle": style.LeadingSymbol = LeadingSymbol.Circle; break;
					case "square": style.LeadingSymbol = LeadingSymbol.Square; break;
					case "decimal": style.LeadingSymbol = LeadingSymbol.Decimal; break;
					case "lower-alpha": style.LeadingSymbol = LeadingSymbol.LowerAlpha; break;
					case "upper-alpha": style.LeadingSymbol = LeadingSymbol.UpperAlpha; break;
					case "lower-roman": style.LeadingSymbol = LeadingSymbol.LowerRoman; break;
					case "upper-roman": style.LeadingSymbol = LeadingSymbol.UpperRoman; break;
					// An unknown type becomes Disc; a missing property leaves the symbol
					// unchanged.
					default: style.LeadingSymbol = LeadingSymbol.Disc; break;
				}
			}
		}

		public static void SetTableStyle(TableStyle style, Hashtable css)
		{
			// Only the box properties apply; the cell padding and spacing fields are not touched.
			SetBoxStyle(style, css);
		}

		/// <summary>
		/// The attribute keys that RichText.MergeStyle reads.
		/// </summary>
		public static void SetRichTextAttributes(RichText richText, Hashtable css)
		{
			if(css == null)
				return;
			Hashtable attributes = richText.Attributes;
			string value;
			float number;
			// When the property is absent, value is null and both comparisons fail. Unlike
			// SetItemStyle, these flags are only ever set to true, never cleared.
			if((value = Css(css, "font-weight")) == "bold" || value == "bolder")
				attributes["bold"] = true;
			if((value = Css(css, "font-style")) == "italic" || value == "oblique")
				attributes["italic"] = true;
			if((value = Css(css, "text-decoration")) != null)
			{
				if(value.IndexOf("underline") >= 0)
					attributes["underline"] = true;
				if(value.IndexOf("line-through") >= 0)
					attributes["strike"] = true;
			}
			if((value = Css(css, "font-family")) != null)
				attributes["name"] = value.Split(',')[0].Trim().Trim('\'', '"');
			if((value = Css(css, "font-size")) != null && ParseFontSize(value, out number))
				attributes["size"] = number;
			if((value = Css(css, "color")) != null)
				attributes["color"] = ParseColor(value, Color.Black);
			// Super gives -4 and sub gives 4; a length is negated in the same way, so "3px" gives
			// -3.
			if((value = Css(css, "vertical-align")) != null)
			{
				if(value == "super")
					attributes["shift"] = -4f;
				else if(value == "sub")
					attributes["shift"] = 4f;
				else if(ParseLength(value, out number))
					attributes["shift"] = -number;
			}
		}

		public static LeadingSymbol GetOrderedListLeadingSymbol(string type)
		{
			// Matching is case-sensitive here ("a" and "A" differ); anything else, null included,
			// gives Decimal.
			switch(type)
			{
				case "a": return LeadingSymbol.LowerAlpha;
				case "A": return LeadingSymbol.UpperAlpha;
				case "i": return LeadingSymbol.LowerRoman;
				case "I": return LeadingSymbol.UpperRoman;
				default: return LeadingSymbol.Decimal;
			}
		}

		public static LeadingSymbol GetUnOrderedListLeadingSymbol(string type)
		{
			// Matching is case-insensitive here, and null gives Disc.
			switch(type == null ? "" : type.ToLower())
			{
				case "circle": return LeadingSymbol.Circle;
				case "square": return LeadingSymbol.Square;
				default: return LeadingSymbol.Disc;
			}
		}
		#endregion

		#region output
		/// <summary>
		/// Writes the element as HTML: Tree puts each child on its own line, Block ends with a line
		/// break, Inline writes everything on one line.
		/// </summary>
		public virtual void Output(TextWriter writer)
		{
			writer.Write("<" + Tag);
			foreach(DictionaryEntry attribute in CreateAttributes())
				writer.Write(" {0}=\"{1}\"", attribute.Key, HttpUtility.HtmlAttributeEncode(Convert.ToString(attribute.Value)));
			if(style != null && style.Length > 0)
				writer.Write(" style=\"{0}\"", HttpUtility.HtmlAttributeEncode(style));
			// A void tag is self-closed only when it has no children; otherwise it gets an open
			// and a close tag like any other element.
			if(ChildNodes.Count == 0 && (Tag == "br" || Tag == "img" || Tag == "hr" || Tag == "input" || Tag == "col" || Tag == "link" || Tag == "base" || Tag == "param"))
			{
				writer.Write(" />");
			}
			else
			{
				writer.Write(">");
				foreach(HtmlElement child in ChildNodes)
				{
					// In Tree format a line break comes before each child and before the closing
					// tag.
					if(OutputFormat == OutputFormat.Tree)
						writer.WriteLine();
					child.Output(writer);
				}
				if(OutputFormat == OutputFormat.Tree && ChildNodes.Count > 0)
					writer.WriteLine();
				writer.Write("</" + Tag + ">");
			}
			if(OutputFormat == OutputFormat.Block)
				writer.WriteLine();
		}
		#endregion

		#region CSS value parsing
		static string Css(Hashtable css, string name)
		{
			object value = css[name];
			// Trimmed and lowercased, so every comparison against lowercase literals works
			// whatever case the source used.
			return value == null ? null : value.ToString().Trim().ToLower();
		}

		static System.Drawing.FontStyle SetFlag(System.Drawing.FontStyle style, System.Drawing.FontStyle flag, bool on)
		{
			return on ? style | flag : style & ~flag;
		}

		static bool ParseNumber(string value, out float number)
		{
			value = value.Trim();
			int end = 0;
			// Reads a leading run of digits and dots, with a sign allowed only first: "12.5px"
			// parses "12.5", while "px" leaves an empty string and fails.
			while(end < value.Length && (char.IsDigit(value[end]) || value[end] == '.' || (end == 0 && (value[end] == '-' || value[end] == '+'))))
				end++;
			return float.TryParse(value.Substring(0, end), NumberStyles.Float, CultureInfo.InvariantCulture, out number);
		}

		/// <summary>A CSS length in pixels (px, pt, em, or a bare number).</summary>
		static bool ParseLength(string value, out float length)
		{
			if(!ParseNumber(value, out length))
				return false;
			// "12pt" becomes 16 and "2em" becomes 32; "10px", "10" and any other suffix keep the
			// number as written.
			if(value.EndsWith("pt"))
				length = length * 4 / 3;
			else if(value.EndsWith("em"))
				length *= 16;
			return true;
		}

		/// <summary>A CSS font size in points.</summary>
		static bool ParseFontSize(string value, out float size)
		{
			switch(value)
			{
				// Both xx-small and x-small map to 7.5 points.
				case "xx-small": size = 7.5f; return true;
				case "x-small": size = 7.5f; return true;
				case "small": size = 10; return true;
				case "medium": size = 12; return true;
				case "large": size = 13.5f; return true;
				case "x-large": size = 18; return true;
				case "xx-large": size = 24; return true;
			}
			if(!ParseNumber(value, out size))
				return false;
			// "16px" becomes 12 points and "1.5em" becomes 18; zero or negative sizes are
			// rejected.
			if(value.EndsWith("px"))
				size = size * 3 / 4;
			else if(value.EndsWith("em"))
				size *= 12;
			return size > 0;
		}

		static float[] Sides(Hashtable css, string name)
		{
			string value = Css(css, name);
			float[] sides = null;
			float length;
			if(value != null)
			{
				string[] parts = value.Split(new char[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
				float[] v = new float[parts.Length];
				// A part that fails to parse is left at 0.
				for(int i = 0; i < parts.Length; i++)
					ParseLength(parts[i], out v[i]);
				if(v.Length > 0)
				{
					// top, right, bottom, left as CSS gives them
					sides = new float[4];
					sides[0] = v[0];
					// CSS shorthand: "5px 10px" gives top 5, right 10, bottom 5, left 10; with
					// three values the left copies the right.
					sides[1] = v.Length > 1 ? v[1] : v[0];
					sides[2] = v.Length > 2 ? v[2] : v[0];
					sides[3] = v.Length > 3 ? v[3] : sides[1];
				}
			}
			string[] names = { "-top", "-right", "-bottom", "-left" };
			for(int i = 0; i < 4; i++)
			{
				// Single-side properties override the shorthand. With only "margin-left:4px" the
				// result is 0, 0, 0, 4, so the other sides become zero.
				if((value = Css(css, name + names[i])) != null && ParseLength(value, out length))
				{
					if(sides == null)
						sides = new float[4];
					sides[i] = length;
				}
			}
			return sides;
		}

		protected static Alignment ParseAlign(string value)
		{
			// "middle" also centres; null, "justify" and any other value give Left.
			switch(value == null ? "" : value.Trim().ToLower())
			{
				case "center": case "middle": return Alignment.Center;
				case "right": return Alignment.Right;
				default: return Alignment.Left;
			}
		}

		static Color ParseColor(string value, Color defaultValue)
		{
			try
			{
				value = value.Trim();
				if(value.StartsWith("rgb("))
				{
					// "rgb(255, 0, 0)" becomes red; a missing component or a bad number throws and
					// falls to the default.
					string[] c = value.Substring(4).TrimEnd(')').Split(',');
					return Color.FromArgb(int.Parse(c[0].Trim()), int.Parse(c[1].Trim()), int.Parse(c[2].Trim()));
				}
				// Six bare hex digits such as "ff0000" get a '#'; a name such as "orange" is not
				// hex and passes through as a colour name.
				if(value.Length == 6 && !value.StartsWith("#") && int.TryParse(value, NumberStyles.HexNumber, null, out int hex))
					value = "#" + value;
				return ColorTranslator.FromHtml(value);
			}
			catch
			{
				// Any failure, an unknown name included, returns the caller's default, which in
				// most Set*Style calls is the current value.
				return defaultValue;
			}
		}
		#endregion
	}

	/// <summary>
	/// A text node: becomes a PlainText aligned by its text-align.
	/// </summary>
	internal class PCDATA : HtmlElement
	{
		public string Text;

		public PCDATA(string text)
		{
			Text = text;
		}

		public PCDATA(XmlNode node)
		{
			// For a text node Value is its text; it stays raw here and is encoded only by Output.
			Text = node.Value;
		}

		public override DocumentItem CreateDocumentItem(ItemContainer container)
		{
			PlainText text = new PlainText(Text);
			text.Parent = container;
			// Only text-align is read here, usually inherited through CheckChildStyle; other
			// inherited properties are ignored.
			if(StyleNameValues != null && StyleNameValues.ContainsKey("text-align"))
				text.OwnStyle.Align = ParseAlign(StyleNameValues["text-align"].ToString());
			return text;
		}

		public override void Output(TextWriter writer)
		{
			// HtmlEncode escapes characters such as <, > and &, so the text cannot form markup in
			// the output.
			writer.Write(HttpUtility.HtmlEncode(Text));
		}
	}
}
