/*
 * Converts an HTML dd element into a Paragraph tagged "dd". Each child element is added inside
 * that paragraph.
 */
using System.Xml;
using RTE.Converters.LayoutSystem;
using System.Collections;


namespace RTE.Converters.Html
{
	internal class Elem_dd : HtmlElement
	{
		
		public Elem_dd(XmlNode node) : base(node)
		{
			StyleNameValues = ParseStyle(node);
			foreach (XmlNode n in node.ChildNodes)
			{ ChildNodes.Add(CreateFromXmlNode(n)); }
		}
		public Elem_dd()
		{
			Tag="dd";
			this.OutputFormat=OutputFormat.Block;

		}

		/// <summary>
		/// Children receive the paragraph as their container. The tag string lets later layout code
		/// tell it apart from other paragraphs.
		/// </summary>
		public override DocumentItem CreateDocumentItem(ItemContainer container)
		{
			Paragraph a = new RTE.Converters.LayoutSystem.Paragraph();
			a.Parent = container;
			a.Tag = "dd";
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
