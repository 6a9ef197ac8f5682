/*
 * Converts an HTML b element into a bold RichText. Its child elements become the nested items.
 */
using System.Xml;
using RTE.Converters.LayoutSystem;
using System.Collections;


namespace RTE.Converters.Html
{
	internal class Elem_b : HtmlElement
	{
		
		public Elem_b(XmlNode node) : base(node)
		{
			StyleNameValues = ParseStyle(node);
			foreach (XmlNode n in node.ChildNodes)
			{ ChildNodes.Add(CreateFromXmlNode(n)); }
		}
		public Elem_b()
		{
			Tag="b";
			this.OutputFormat=OutputFormat.Inline;

		}


		public override DocumentItem CreateDocumentItem(ItemContainer container)
		{
			RichText a = new RTE.Converters.LayoutSystem.RichText();
			a.Parent = container;
			// Bold is recorded twice, as an attribute and as a font style flag. The flag is ORed
			// in after SetItemStyle so inline style cannot clear it.
			a.Attributes["bold"] = true;

			SetItemStyle(a.OwnStyle, StyleNameValues);
			a.OwnStyle.FontStyle |= System.Drawing.FontStyle.Bold;

			foreach (HtmlElement o in ChildNodes)
			{
				// Children are created against the outer container rather than this RichText.
				a.Add(o.CreateDocumentItem(container));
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
