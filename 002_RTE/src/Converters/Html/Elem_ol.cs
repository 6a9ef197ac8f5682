/*
 * Converts an ol element into a List whose leading symbol is chosen from the type attribute.
 * Inline list style is then applied, and each child is converted with the list as its container.
 */
using System.Collections;
using RTE.Converters.LayoutSystem;
using System.Xml;

namespace RTE.Converters.Html
{
	internal class Elem_ol : HtmlElement
	{
		/// <summary>
		/// Holds the type attribute as read, or null when it is absent. That null is what reaches
		/// GetOrderedListLeadingSymbol, and it also keeps the attribute out of CreateAttributes.
		/// </summary>
		public string type;

		public Elem_ol(XmlNode node) : base(node)
		{
			type = GetstringAttribute(node, "type");
			StyleNameValues = ParseStyle(node);
			foreach (XmlNode child in node.ChildNodes)
				ChildNodes.Add(CreateFromXmlNode(child));
		}

		public Elem_ol()
		{
			Tag = "ol";
			OutputFormat = OutputFormat.Tree;
			type = null;
		}

		public override DocumentItem CreateDocumentItem(ItemContainer container)
		{
			RTE.Converters.LayoutSystem.List list = new RTE.Converters.LayoutSystem.List();
			list.Parent = container;
			list.OwnStyle.LeadingSymbol = HtmlElement.GetOrderedListLeadingSymbol(type);
            // This runs after the leading symbol is chosen, so any list style value it sets is
            // applied last.
            HtmlElement.SetListStyle(list.OwnStyle, StyleNameValues);
			foreach (HtmlElement child in ChildNodes)
				list.Add(child.CreateDocumentItem(list));
			return list;
		}
		
		public override Hashtable CreateAttributes()
		{
			Hashtable dict = base.CreateAttributes();
			if (type != null)
			{
				AddAttribute(dict, "type", type.ToString());
			}
			return dict;
		}

    }
}
