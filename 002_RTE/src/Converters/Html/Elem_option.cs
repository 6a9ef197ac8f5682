/*
 * Parses an option element's style and children into the element tree. CreateDocumentItem returns
 * null, and Elem_select also returns null, so option text is never laid out.
 */
using System.Collections;
using RTE.Converters.LayoutSystem;
using System.Xml;

namespace RTE.Converters.Html
{
	internal class Elem_option : HtmlElement
	{
		public Elem_option(XmlNode node) : base(node)
		{
			StyleNameValues = ParseStyle(node);
			foreach (XmlNode child in node.ChildNodes)
				ChildNodes.Add(CreateFromXmlNode(child));
		}

		public Elem_option()
		{
			Tag = "option";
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
