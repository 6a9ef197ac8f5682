/*
 * Keeps a head element in the element tree: its style and children are still parsed.
 * CreateDocumentItem returns null, so nothing from the head, including its children, becomes a
 * layout item.
 */
using System.Collections;
using RTE.Converters.LayoutSystem;
using System.Xml;

namespace RTE.Converters.Html
{
	internal class Elem_head : HtmlElement
	{
		public Elem_head(XmlNode node) : base(node)
		{
			StyleNameValues = ParseStyle(node);
			foreach (XmlNode child in node.ChildNodes)
				ChildNodes.Add(CreateFromXmlNode(child));
		}

		public Elem_head()
		{
			Tag = "head";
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
