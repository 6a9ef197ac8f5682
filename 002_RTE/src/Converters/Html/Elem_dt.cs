/*
 * Converts an HTML dt element into a Paragraph tagged "dt". Each child element is added inside
 * that paragraph.
 */
using System.Xml;
using RTE.Converters.LayoutSystem;
using System.Collections;


namespace RTE.Converters.Html
{
	internal class Elem_dt : HtmlElement
	{
		
		public Elem_dt(XmlNode node) : base(node)
		{
			StyleNameValues = ParseStyle(node);
			foreach (XmlNode n in node.ChildNodes)
			{ ChildNodes.Add(CreateFromXmlNode(n)); }
		}
		public Elem_dt()
		{
			Tag="dt";
			this.OutputFormat=OutputFormat.Block;

		}

		/// <summary>
		/// The "dt" tag keeps the term distinguishable from its "dd" sibling inside the same List.
		/// </summary>
		public override DocumentItem CreateDocumentItem(ItemContainer container)
		{
			Paragraph a = new RTE.Converters.LayoutSystem.Paragraph();
			a.Parent = container;
			a.Tag = "dt";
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
