/*
 * Converts an HTML div element into a Box. The element's inline item and box styles are applied to
 * the Box, and each child becomes a nested item.
 */
using System.Xml;
using RTE.Converters.LayoutSystem;
using System.Collections;


namespace RTE.Converters.Html
{
	internal class Elem_div : HtmlElement
	{
		
		public Elem_div(XmlNode node) : base(node)
		{
			StyleNameValues = ParseStyle(node);
			foreach (XmlNode n in node.ChildNodes)
			{ ChildNodes.Add(CreateFromXmlNode(n)); }
		}
		public Elem_div()
		{
			Tag="div";
			this.OutputFormat=OutputFormat.Tree;

		}
		
		

		public override DocumentItem CreateDocumentItem(ItemContainer container)
		{
			Box a = new RTE.Converters.LayoutSystem.Box();
			a.Parent = container;
			
			// Item styles such as font and color are applied first, then box styles from the same
			// table.
			SetItemStyle(a.OwnStyle, StyleNameValues);
			SetBoxStyle(a.OwnStyle, StyleNameValues);
			foreach (HtmlElement o in ChildNodes)
			{
				a.Add(o.CreateDocumentItem(a));
			}
			return a;
		}
		public override Hashtable CreateAttributes()
		{
			Hashtable hash = base.CreateAttributes();
			return hash;
		}
	}
}
