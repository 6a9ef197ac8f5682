/*
 * Renders an s element as a RichText run that is marked strikethrough in two ways: by a strike
 * attribute and by its own font style. Each converted child is added into that run.
 */
using System.Drawing;
using System.Collections;
using RTE.Converters.LayoutSystem;
using System.Xml;

namespace RTE.Converters.Html
{
	internal class Elem_s : HtmlElement
	{
		public Elem_s(XmlNode node) : base(node)
		{
			StyleNameValues = ParseStyle(node);
			foreach (XmlNode child in node.ChildNodes)
				ChildNodes.Add(CreateFromXmlNode(child));
		}

		public Elem_s()
		{
			Tag = "s";
			OutputFormat = OutputFormat.Inline;
		}

		public override DocumentItem CreateDocumentItem(ItemContainer container)
		{
			RichText rt = new RichText();
			rt.Parent = container;
			rt.Attributes["strike"] = true;
			HtmlElement.SetItemStyle(rt.OwnStyle, StyleNameValues);
			// OR-ing keeps any font style flags set from the inline style by SetItemStyle, such as
			// bold or italic, and adds strikeout to them.
			rt.OwnStyle.FontStyle |= FontStyle.Strikeout;
			
			foreach (HtmlElement child in ChildNodes)
			{
				rt.Add(child.CreateDocumentItem(container));
			}
			return rt;
		}

		public override Hashtable CreateAttributes()
		{
			Hashtable dict = base.CreateAttributes();
			return dict;
		}

    }
}
