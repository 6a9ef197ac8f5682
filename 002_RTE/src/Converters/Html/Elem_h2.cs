/*
 * Converts an HTML h2 element into a Paragraph tagged "h2" with a 24-point bold font. Each child
 * becomes an item inside that paragraph.
 */
using System.Xml;
using RTE.Converters.LayoutSystem;
using System.Collections;


namespace RTE.Converters.Html
{
	internal class Elem_h2 : HtmlElement
	{
		
		public Elem_h2(XmlNode node) : base(node)
		{
			StyleNameValues = ParseStyle(node);
			foreach (XmlNode n in node.ChildNodes)
			{ ChildNodes.Add(CreateFromXmlNode(n)); }
		}
		public Elem_h2()
		{
			Tag="h2";
			this.OutputFormat=OutputFormat.Block;

		}


		public override DocumentItem CreateDocumentItem(ItemContainer container)
		{
			Paragraph a = new RTE.Converters.LayoutSystem.Paragraph();
			a.Parent = container;
			a.Tag = "h2";
			// Size 24 sits between h1's 32 and h3's 18.
			a.OwnStyle.FontSize =24;
			// Assignment rather than OR makes Bold the paragraph's only font style flag.
			a.OwnStyle.FontStyle = System.Drawing.FontStyle.Bold;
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
