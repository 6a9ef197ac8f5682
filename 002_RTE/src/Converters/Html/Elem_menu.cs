/*
 * Converts a menu element into a List item. The list is passed as the container to each child, so
 * li children become paragraphs inside it. Unlike ol, no leading symbol or inline list style is
 * set.
 */
using System.Collections;
using RTE.Converters.LayoutSystem;
using System.Xml;

namespace RTE.Converters.Html
{
	internal class Elem_menu : HtmlElement
	{
		public Elem_menu(XmlNode node) : base(node)
		{
			StyleNameValues = ParseStyle(node);
			foreach (XmlNode child in node.ChildNodes)
				ChildNodes.Add(CreateFromXmlNode(child));
		}

		public Elem_menu()
		{
			Tag = "menu";
			OutputFormat = OutputFormat.Tree;
		}

		public override DocumentItem CreateDocumentItem(ItemContainer container)
		{
			RTE.Converters.LayoutSystem.List list = new RTE.Converters.LayoutSystem.List();
			list.Parent = container;
			foreach (HtmlElement child in ChildNodes)
				list.Add(child.CreateDocumentItem(list));
			return list;
		}
		
		public override Hashtable CreateAttributes()
		{
			Hashtable dict = base.CreateAttributes();
			return dict;
		}

    }
}
