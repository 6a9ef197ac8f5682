/*
 * Parses a select element's style and its option children into the element tree.
 * CreateDocumentItem returns null, so the control and its options produce no layout item.
 */
using System.Collections;
using RTE.Converters.LayoutSystem;
using System.Xml;

namespace RTE.Converters.Html
{
	internal class Elem_select : HtmlElement
	{
		public Elem_select(XmlNode node) : base(node)
		{
			StyleNameValues = ParseStyle(node);
			foreach (XmlNode child in node.ChildNodes)
				ChildNodes.Add(CreateFromXmlNode(child));
		}

		public Elem_select()
		{
			Tag = "select";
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
