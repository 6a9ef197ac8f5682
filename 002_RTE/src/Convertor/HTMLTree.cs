using System;
using System.Drawing;
using System.Globalization;
using System.Text.RegularExpressions;
using System.Xml;
using RTE.Convertor.PDF;
using RTE.Impl;

namespace RTE.Convertor
{
	/// <summary>
	/// One parsed element of the old HTML to PDF engine. The text before its first child element is
	/// its Text; each later text run is a child node with the tag name "#text". Css holds the style declarations and the presentational attributes.
	/// </summary>
	public class HTMLNode
	{
		public const string TextTag = "#text";

		private string tagName;
		private string text = "";
		private Csss css = new Csss();
		private Params param = new Params();
		private HTMLNodes nodes = new HTMLNodes();

		public HTMLNode(string tagName)
		{
			this.tagName = tagName.ToLower();
		}

		public string TagName
		{
			get { return tagName; }
		}

		public string Text
		{
			get { return text; }
			set { text = value == null ? "" : value; }
		}

		public bool HasText
		{
			get { return text.Trim().Length > 0; }
		}

		public Csss Css
		{
			get { return css; }
		}

		public Params Param
		{
			get { return param; }
		}

		public HTMLNodes Nodes
		{
			get { return nodes; }
		}

		/// <summary>The id attribute (a name attribute on a), or "".</summary>
		public string ID
		{
			get
			{
				Param id = param.ByName("id");
				if(id == null && tagName == "a")
					id = param.ByName("name");
				return id == null || id.Value == null ? String.Empty : id.Value.Trim();
			}
		}

		/// <summary>The widest fixed width (in pixels, not percent) in this subtree, or -1.</summary>
		public int Width
		{
			get
			{
				int width = -1;
				Param attribute = param.ByName("width");
				int index = css.Css.IndexOf("width", CssType.ForAll, "");
				string value = index != -1 ? css.Css[index].Value : attribute != null ? attribute.Value : null;
				if(value != null && value.IndexOf('%') < 0)
					width = HTMLTree.FontSizeFromHTML(value);
				for(int i = 0; i < nodes.Count; i++)
					width = Math.Max(width, nodes[i].Width);
				return width;
			}
		}
	}

	/// <summary>
	/// Parses tag soup HTML (through SafeHtmlParser) into HTMLNodes, and holds the helpers that read
	/// HTML attribute and CSS values for the PDF engine.
	/// </summary>
	public class HTMLTree
	{
		public static string defaultFontName = "Times New Roman";
		/// <summary>In half points: the engine starts at defaultFontSize / 2 points.</summary>
		public static uint defaultFontSize = 24;

		// attributes copied into the node's CSS under the same name
		static readonly string[] cssAttributes = { "size", "align", "color", "display", "background-color", "text-decoration", "font-size" };

		private HTMLNode rootNode;
		private HTMLNode bodyNode;
		private string title = "";

		public HTMLTree(string html)
		{
			XmlDocument doc = new XmlDocument();
			XmlElement root = doc.CreateElement("root");
			doc.AppendChild(root);
			SafeHtmlParser.ParseHtml(root, html);

			XmlElement htmlElement = root.SelectSingleNode("html") as XmlElement;
			rootNode = Convert(htmlElement != null ? (XmlNode)htmlElement : root, htmlElement != null ? "html" : "body");
			if(bodyNode == null)
				bodyNode = rootNode;
			XmlNode titleNode = root.SelectSingleNode("//title");
			if(titleNode != null)
				title = Regex.Replace(titleNode.InnerText, @"\s+", " ").Trim();
		}

		private HTMLNode Convert(XmlNode element, string tagName)
		{
			HTMLNode node = new HTMLNode(tagName);
			if(tagName == "body")
				bodyNode = node;
			foreach(XmlAttribute attribute in element.Attributes)
			{
				string name = attribute.Name.ToLower();
				node.Param.Add(name, attribute.Value);
				if(Array.IndexOf(cssAttributes, name) >= 0)
					node.Css.SetNameValue(name, attribute.Value, CssType.ForAll, "");
				else if(name == "style")
				{
					foreach(string declaration in attribute.Value.Split(';'))
					{
						int colon = declaration.IndexOf(':');
						if(colon > 0)
							node.Css.SetNameValue(declaration.Substring(0, colon).Trim(), declaration.Substring(colon + 1).Trim(), CssType.ForAll, "");
					}
				}
			}
			// CSS text-align stands for the align attribute where that is missing
			int textAlign = node.Css.Css.IndexOf("text-align", CssType.ForAll, "");
			if(textAlign != -1 && node.Css.Css.IndexOf("align", CssType.ForAll, "") == -1)
				node.Css.SetNameValue("align", node.Css.Css[textAlign].Value, CssType.ForAll, "");

			if(tagName == "style" || tagName == "script" || tagName == "title")
				return node;
			foreach(XmlNode child in element.ChildNodes)
			{
				if(child.NodeType == XmlNodeType.Element)
				{
					node.Nodes.Add(Convert(child, child.Name));
				}
				else if(child.NodeType == XmlNodeType.Text || child.NodeType == XmlNodeType.CDATA)
				{
					string text = tagName == "pre" ? child.Value : Regex.Replace(child.Value, @"\s+", " ").Trim();
					if(text.Length == 0)
						continue;
					if(node.Nodes.Count == 0 && node.Text.Length == 0)
					{
						node.Text = text;
						continue;
					}
					HTMLNode textNode = new HTMLNode(HTMLNode.TextTag);
					textNode.Text = text;
					node.Nodes.Add(textNode);
				}
			}
			return node;
		}

		public string Title
		{
			get { return title; }
		}

		public HTMLNode RootNode
		{
			get { return rootNode; }
		}

		public HTMLNode BodyNode
		{
			get { return bodyNode; }
		}

		/// <summary>
		/// The number a size value starts with ("12px", "3", "50%"), with the CSS size keywords in
		/// points; 0 when there is none.
		/// </summary>
		public static int FontSizeFromHTML(string value)
		{
			value = value.Trim().ToLower();
			switch(value)
			{
				case "xx-small": case "x-small": return 8;
				case "small": return 10;
				case "medium": return 12;
				case "large": return 14;
				case "x-large": return 18;
				case "xx-large": return 24;
			}
			Match m = Regex.Match(value, @"^[+-]?\d+(\.\d+)?");
			if(!m.Success)
				return 0;
			double number = double.Parse(m.Value, CultureInfo.InvariantCulture);
			if(value.EndsWith("em"))
				number *= 12;
			return (int)number;
		}

		/// <summary>A color name, #rgb or #rrggbb (also without #), or rgb(r,g,b); Color.Empty if none.</summary>
		public static Color ColorFromHTML(string value)
		{
			value = value.Trim();
			try
			{
				Match rgb = Regex.Match(value, @"^rgb\(\s*(\d+)\s*,\s*(\d+)\s*,\s*(\d+)\s*\)$", RegexOptions.IgnoreCase);
				if(rgb.Success)
					return Color.FromArgb(int.Parse(rgb.Groups[1].Value), int.Parse(rgb.Groups[2].Value), int.Parse(rgb.Groups[3].Value));
				if(Regex.IsMatch(value, "^[0-9a-fA-F]{6}$"))
					value = "#" + value;
				return ColorTranslator.FromHtml(value);
			}
			catch
			{
				return Color.Empty;
			}
		}

		public static Alignment AlignFromHtml(string value)
		{
			switch(value.Trim().ToLower())
			{
				case "left": return Alignment.Left;
				case "right": return Alignment.Right;
				case "center": case "middle": return Alignment.Center;
				default: return Alignment.Default;
			}
		}

		public static bool IsForm(string tag)
		{
			return tag == "input" || tag == "select" || tag == "textarea" || tag == "button";
		}

		/// <summary>position, left, top and width of a div's CSS.</summary>
		public static void ParseDivStyle(HTMLNode node, DivPos divPos)
		{
			string value = CssValue(node, "position");
			if(value != null)
			{
				switch(value.ToLower())
				{
					case "absolute": divPos.PosType = PositionType.Absolute; break;
					case "relative": divPos.PosType = PositionType.Relative; break;
					case "fixed": divPos.PosType = PositionType.Fixed; break;
					default: divPos.PosType = PositionType.Static; break;
				}
			}
			if((value = CssValue(node, "left")) != null)
				divPos.Left = FontSizeFromHTML(value);
			if((value = CssValue(node, "top")) != null)
				divPos.Top = FontSizeFromHTML(value);
			if((value = CssValue(node, "width")) != null && value.IndexOf('%') < 0)
				divPos.Width = FontSizeFromHTML(value);
		}

		/// <summary>
		/// A table's width, border, cellpadding, background and alignment; the margins of its sides
		/// are the cellpadding that its cells take over.
		/// </summary>
		public static void ParseRectStyleFromHTML(HTMLNode node, RectStyle rect)
		{
			Param attribute = node.Param.ByName("width");
			string width = CssValue(node, "width");
			if(width == null && attribute != null)
				width = attribute.Value;
			if(width != null && width.IndexOf('%') < 0 && FontSizeFromHTML(width) > 0)
				rect.Width = rect.OrginWidth = FontSizeFromHTML(width);

			int border = (attribute = node.Param.ByName("border")) != null ? FontSizeFromHTML(attribute.Value) : 0;
			int padding = (attribute = node.Param.ByName("cellpadding")) != null ? FontSizeFromHTML(attribute.Value) : 2;
			Color borderColor = (attribute = node.Param.ByName("bordercolor")) != null ? ColorFromHTML(attribute.Value) : Color.Black;
			foreach(RectSide side in new RectSide[] { rect.TopBorder, rect.LeftBorder, rect.RightBorder, rect.BottomBorder })
			{
				side.Width = border;
				side.Margin = padding;
				side.Color = borderColor;
				side.Type = border > 0 ? BorderType.SOLID : BorderType.NONE;
			}
			if((attribute = node.Param.ByName("bgcolor")) != null)
				rect.BgColor = ColorFromHTML(attribute.Value);
			if((attribute = node.Param.ByName("align")) != null)
				rect.Align = AlignFromHtml(attribute.Value);
		}

		private static string CssValue(HTMLNode node, string name)
		{
			int index = node.Css.Css.IndexOf(name, CssType.ForAll, "");
			return index == -1 ? null : node.Css.Css[index].Value;
		}
	}
}
