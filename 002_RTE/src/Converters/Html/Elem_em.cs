/*
 * Converts an HTML em element into a RichText built the same way as the b element's. It is marked
 * bold through both an attribute and a font style flag.
 */
using System.Xml;
using RTE.Converters.LayoutSystem;
using System.Collections;


namespace RTE.Converters.Html

{
	internal class Elem_em : HtmlElement
	{
		
		public Elem_em(XmlNode node) : base(node)
		{
			StyleNameValues = ParseStyle(node);
			foreach (XmlNode n in node.ChildNodes)
			{ ChildNodes.Add(CreateFromXmlNode(n)); }
		}
		public Elem_em()
		{
			Tag="em";
			this.OutputFormat=OutputFormat.Inline;

		}


		public override DocumentItem CreateDocumentItem(ItemContainer container)
		{
			RichText a = new RTE.Converters.LayoutSystem.RichText();
			a.Parent = container;
			// Bold is set as an attribute and is ORed into the font style after SetItemStyle, so
			// inline style cannot clear it.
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
