/*
 * Parses a noscript element's style and children into the element tree. CreateDocumentItem returns
 * null, so neither the element nor its content is laid out.
 */
using System.Collections;
using RTE.Converters.LayoutSystem;
using System.Xml;

namespace RTE.Converters.Html
{
	internal class Elem_noscript : HtmlElement
	{
		public Elem_noscript(XmlNode node) : base(node)
		{
			StyleNameValues = ParseStyle(node);
			foreach (XmlNode child in node.ChildNodes)
				ChildNodes.Add(CreateFromXmlNode(child));
		}

		public Elem_noscript()
		{
			Tag = "noscript";
			OutputFormat = OutputFormat.Tree;
		}

		public override DocumentItem CreateDocumentItem(ItemContainer container)
		{
			return null;
		}
		
		public override Hashtable CreateAttributes()
		{
			Hashtable dict = base.CreateAttributes();
			return dict;
		}

    }
}
