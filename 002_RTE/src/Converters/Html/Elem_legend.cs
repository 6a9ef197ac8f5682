/*
 * Converts a legend element into a Box that holds its children. The box is styled from the inline
 * style by the item-style call and then the box-style call, in that order.
 */
using System.Collections;
using RTE.Converters.LayoutSystem;
using System.Xml;

namespace RTE.Converters.Html
{
	internal class Elem_legend : HtmlElement
	{
		public Elem_legend(XmlNode node) : base(node)
		{
			StyleNameValues = ParseStyle(node);
			foreach (XmlNode child in node.ChildNodes)
				ChildNodes.Add(CreateFromXmlNode(child));
		}

		public Elem_legend()
		{
			Tag = "legend";
			OutputFormat = OutputFormat.Tree;
		}

		public override DocumentItem CreateDocumentItem(ItemContainer container)
		{
			Box box = new Box();
			box.Parent = container;
			HtmlElement.SetItemStyle(box.OwnStyle, StyleNameValues);
            HtmlElement.SetBoxStyle(box.OwnStyle, StyleNameValues);
			foreach (HtmlElement child in ChildNodes)
				box.Add(child.CreateDocumentItem(box));
			return box;
		}
		
		public override Hashtable CreateAttributes()
		{
			Hashtable dict = base.CreateAttributes();
			return dict;
		}

    }
}
