/*
 * Turns an li element into a Paragraph tagged li with its inline style applied. Each child is
 * converted with the paragraph as its container and added to it. Elem_ol and Elem_menu add these
 * paragraphs to their List.
 */
using System.Collections;
using RTE.Converters.LayoutSystem;
using System.Xml;

namespace RTE.Converters.Html
{
	internal class Elem_li : HtmlElement
	{
		public Elem_li(XmlNode node) : base(node)
		{
			StyleNameValues = ParseStyle(node);
			foreach (XmlNode child in node.ChildNodes)
				ChildNodes.Add(CreateFromXmlNode(child));
		}

		public Elem_li()
		{
			Tag = "li";
			OutputFormat = OutputFormat.Block;
		}

		public override DocumentItem CreateDocumentItem(ItemContainer container)
		{
			Paragraph par = new Paragraph();
			par.Parent = container;
			par.Tag = "li";
			HtmlElement.SetItemStyle(par.OwnStyle, StyleNameValues);
			foreach (HtmlElement child in ChildNodes)
				par.Add(child.CreateDocumentItem(par));
			return par;
		}
		
		public override Hashtable CreateAttributes()
		{
			Hashtable dict = base.CreateAttributes();
			return dict;
		}

    }
}
