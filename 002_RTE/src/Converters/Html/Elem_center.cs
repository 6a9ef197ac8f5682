/*
 * Converts an HTML center element into a Box whose own alignment is centered. Each child becomes a
 * nested item.
 */
using System.Xml;
using RTE.Converters.LayoutSystem;
using System.Collections;

namespace RTE.Converters.Html
{
	internal class Elem_center : HtmlElement
	{
		
		public Elem_center(XmlNode node) : base(node)
		{
			StyleNameValues = ParseStyle(node);
			foreach (XmlNode n in node.ChildNodes)
			{ ChildNodes.Add(CreateFromXmlNode(n)); }
		}
		public Elem_center()
		{
			Tag="center";
			this.OutputFormat=OutputFormat.Block;

		}


		public override DocumentItem CreateDocumentItem(ItemContainer container)
		{
			Box a = new RTE.Converters.LayoutSystem.Box();
			a.Parent = container;
			// Only the Box's alignment is set; the element's parsed inline style is not applied
			// here.
			a.OwnStyle.Align = Alignment.Center;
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
