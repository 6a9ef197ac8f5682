/*
 * Converts a pre element into a Paragraph tagged pre, with each child converted using the
 * paragraph as its container. The inline style is parsed, but this method sets no style or font on
 * the paragraph.
 */
using System.Collections;
using RTE.Converters.LayoutSystem;
using System.Xml;

namespace RTE.Converters.Html
{
	internal class Elem_pre : HtmlElement
	{
		public Elem_pre(XmlNode node) : base(node)
		{
			StyleNameValues = ParseStyle(node);
			foreach (XmlNode child in node.ChildNodes)
				ChildNodes.Add(CreateFromXmlNode(child));
		}

		public Elem_pre()
		{
			Tag = "pre";
			OutputFormat = OutputFormat.Block;
		}

		public override DocumentItem CreateDocumentItem(ItemContainer container)
		{
			Paragraph par = new Paragraph();
			par.Parent = container;
			par.Tag = "pre";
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
