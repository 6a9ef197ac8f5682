/*
 * Converts an HTML table caption into a Paragraph tagged "caption". Each child becomes an item
 * inside that paragraph.
 */
using System.Xml;
using RTE.Converters.LayoutSystem;
using System.Collections;


namespace RTE.Converters.Html
{
	internal class Elem_caption : HtmlElement
	{
		
		public Elem_caption(XmlNode node) : base(node)
		{
			StyleNameValues = ParseStyle(node);
			foreach (XmlNode n in node.ChildNodes)
			{ ChildNodes.Add(CreateFromXmlNode(n)); }
		}
		public Elem_caption()
		{
			Tag="caption";
			this.OutputFormat=OutputFormat.Block;

		}


		/// <summary>
		/// Children are built with the paragraph as their container. With no children the result is
		/// an empty tagged paragraph.
		/// </summary>
		public override DocumentItem CreateDocumentItem(ItemContainer container)
		{

			Paragraph a = new RTE.Converters.LayoutSystem.Paragraph();
			a.Parent = container;
			a.Tag = "caption";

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
