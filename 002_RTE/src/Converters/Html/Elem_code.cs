/*
 * Converts an HTML code element into a RichText that uses a fixed-width font. Each child becomes a
 * nested item.
 */
using System.Xml;
using RTE.Converters.LayoutSystem;
using System.Collections;


namespace RTE.Converters.Html
{
	internal class Elem_code : HtmlElement
	{
		
		public Elem_code(XmlNode node) : base(node)
		{
			StyleNameValues = ParseStyle(node);
			foreach (XmlNode n in node.ChildNodes)
			{ ChildNodes.Add(CreateFromXmlNode(n)); }
		}
		public Elem_code()
		{
			Tag="code";
			this.OutputFormat=OutputFormat.Block;;

		}




		public override DocumentItem CreateDocumentItem(ItemContainer container)
		{
			RichText a = new RTE.Converters.LayoutSystem.RichText();
			a.Parent=container;

			// The font family is fixed to Courier New regardless of any inline style.
			a.OwnStyle.FontFamily= "Courier New";
			foreach (HtmlElement o in ChildNodes)
			{
				// Children are created against the outer container, not this RichText.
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
