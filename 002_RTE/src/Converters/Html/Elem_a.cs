/*
 * Maps an HTML anchor element to a layout item that carries its link source and target. The
 * constructor reads href, target and the inline style, and converts every child XML node into an
 * HtmlElement. CreateDocumentItem first checks whether any direct child is an image. Without an
 * image it builds a blue, normally underlined RichText, and text children inherit the link and
 * style. With an image it wraps the children in a Box that holds the link.
 */
using System.Collections.Generic;
using System.Xml;
using RTE.Converters.LayoutSystem;
using System.Drawing;
using System.Collections;


namespace RTE.Converters.Html
{
	internal class Elem_a : HtmlElement
	{
		/// <summary>
		/// Raw href attribute value, copied onto every item that should act as the link.
		/// </summary>
		public string href;
		/// <summary>
		/// Raw target attribute value, copied alongside href.
		/// </summary>
		public string target;

		/// <summary>
		/// Style must be parsed before the children are built so CreateDocumentItem can consult
		/// StyleNameValues.
		/// </summary>
		public Elem_a(XmlNode node) : base(node)
		{
			href = GetstringAttribute(node, "href");
			target = GetstringAttribute(node, "target");
			StyleNameValues = ParseStyle(node);
			foreach (XmlNode n in node.ChildNodes)
			{ ChildNodes.Add(CreateFromXmlNode(n)); }
		}
		public Elem_a()
		{
			Tag = "a";
			this.OutputFormat = OutputFormat.Inline;

		}

		/// <summary>
		/// Returns a RichText for text-only anchors or a Box when an image is a direct child; only
		/// direct children are checked, so an image nested deeper still takes the RichText path.
		/// </summary>
		public override DocumentItem CreateDocumentItem(ItemContainer container)
		{
			bool hasImage = false;
			foreach (object o in ChildNodes)
			{
				HtmlElement el = (HtmlElement)o;
				if (el is Elem_img)
				{
					hasImage = true;
					break;
				}
			}

			if (hasImage == false)
			{
				RichText a = new RTE.Converters.LayoutSystem.RichText();
				a.Parent = container;
				a.LinkSource = this.href;
				a.LinkTarget = this.target;
				// Underline is on by default and is removed only when the inline style is exactly
				// "text-decoration: none".
				a.Attributes["underline"] = true;
				if (this.StyleNameValues.ContainsKey("text-decoration"))
					if (this.StyleNameValues["text-decoration"].ToString() == "none")
						a.Attributes.Remove("underline");

				if (this.StyleNameValues.ContainsKey("font-style"))
					if (this.StyleNameValues["font-style"].ToString() == "italic")
						a.Attributes["italic"] = true;

				SetItemStyle(a.OwnStyle, StyleNameValues);
				// Set after SetItemStyle, so blue replaces any color coming from the inline style.
				a.OwnStyle.FontColor = Color.Blue;
				// Turns the surviving underline attribute into a real font style flag on the
				// item's own style.
				if (a.Attributes.ContainsKey("underline"))
					if ((bool)a.Attributes["underline"])
					a.OwnStyle.FontStyle |= System.Drawing.FontStyle.Underline;

				// Children are built against the outer container; RichText and PlainText results
				// get the link, style and blue color, and any other item is added unchanged.
				foreach (object o in ChildNodes)
				{
					HtmlElement el = (HtmlElement)o;
					DocumentItem item = el.CreateDocumentItem(container);
					if (item is RTE.Converters.LayoutSystem.RichText)
					{
						RTE.Converters.LayoutSystem.RichText r = item as RTE.Converters.LayoutSystem.RichText;
						r.LinkSource = this.href;
						r.LinkTarget = this.target;
						SetItemStyle(r.OwnStyle, StyleNameValues);
						r.OwnStyle.FontColor = Color.Blue;
						a.Add(r);
					}
					else
						if (item is RTE.Converters.LayoutSystem.PlainText)
						{
							RTE.Converters.LayoutSystem.PlainText r = item as RTE.Converters.LayoutSystem.PlainText;
							r.LinkSource = this.href;
							r.LinkTarget = this.target;
							SetItemStyle(r.OwnStyle, StyleNameValues);
							r.OwnStyle.FontColor = Color.Blue;
							a.Add(r);
						}
						else
							a.Add(item);
				}
				return a;
			}
			else
			{
				// Image branch: children are built against this Box and receive no link or color
				// of their own.
				Box a = new RTE.Converters.LayoutSystem.Box();
				a.Parent = container;
				a.LinkSource = this.href;
				a.LinkTarget = this.target;
				foreach (object o in ChildNodes)
				{
					HtmlElement el = (HtmlElement)o;
					a.Add(el.CreateDocumentItem(a));
				}
				return a;

			}

		}

		public override Hashtable CreateAttributes()
		{
			Hashtable hash = base.CreateAttributes();
			return hash;
		}
	}
}
