/*
 * Converts an HTML blockquote element into an indented Box. Each child is built inside that Box.
 */
using System.Xml;
using RTE.Converters.LayoutSystem;
using System.Collections;


namespace RTE.Converters.Html
{
	internal class Elem_blockquote : HtmlElement
	{
		
		public Elem_blockquote(XmlNode node) : base(node)
		{
			StyleNameValues = ParseStyle(node);
			foreach (XmlNode n in node.ChildNodes)
			{ ChildNodes.Add(CreateFromXmlNode(n)); }
		}
		public Elem_blockquote()
		{
			Tag="blockquote";
			this.OutputFormat=OutputFormat.Block;

		}

		public override DocumentItem CreateDocumentItem(ItemContainer container)
		{
			Box a = new RTE.Converters.LayoutSystem.Box();
			a.Parent = container;
			// The left indent is four times the font size read from ItemStyle; for example, a
			// 12-point size gives a margin of 48.
			a.OwnStyle.Margin.Left = a.ItemStyle.FontSize * 4;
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
