/*
 * Converts an HTML address element into a Paragraph tagged "address". Each child node is converted
 * in turn and added to it.
 */
using System.Xml;
using RTE.Converters.LayoutSystem;
using System.Collections;


namespace RTE.Converters.Html
{
	internal class Elem_address : HtmlElement
	{
		
		public Elem_address(XmlNode node) : base(node)
		{
			StyleNameValues = ParseStyle(node);
			foreach (XmlNode n in node.ChildNodes)
			{ ChildNodes.Add(CreateFromXmlNode(n)); }
		}
		public Elem_address()
		{
			Tag="address";
			this.OutputFormat=OutputFormat.Block;

		}


		/// <summary>
		/// Children are built with the paragraph as their container, so the nested items see it as
		/// their parent.
		/// </summary>
		public override DocumentItem CreateDocumentItem(ItemContainer container)
		{
			Paragraph a = new RTE.Converters.LayoutSystem.Paragraph();
			a.Parent = container;
			a.Tag = "address";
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
