/*
 * Renders an i element as a RichText run that is marked italic in two ways: by an italic attribute
 * and by its own font style. Each converted child is added into that run.
 */
using System.Drawing;
using System.Collections;
using RTE.Converters.LayoutSystem;
using System.Xml;

namespace RTE.Converters.Html
{
	internal class Elem_i : HtmlElement
	{
		public Elem_i(XmlNode node) : base(node)
		{
			StyleNameValues = ParseStyle(node);
			foreach (XmlNode child in node.ChildNodes)
				ChildNodes.Add(CreateFromXmlNode(child));
		}

		public Elem_i()
		{
			Tag = "i";
			OutputFormat = OutputFormat.Inline;
		}

		public override DocumentItem CreateDocumentItem(ItemContainer container)
		{
			RichText rt = new RichText();
			rt.Parent = container;
			rt.Attributes["italic"] = true;
			HtmlElement.SetItemStyle(rt.OwnStyle, StyleNameValues);
			// OR-ing adds italic on top of any font style flags that SetItemStyle set from the
			// inline style, such as bold, instead of replacing them.
			rt.OwnStyle.FontStyle |= FontStyle.Italic;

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
