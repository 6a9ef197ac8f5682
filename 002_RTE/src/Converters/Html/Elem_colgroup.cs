/*
 * Represents an HTML colgroup element. It builds its child elements but produces no layout item.
 */
using System.Xml;
using RTE.Converters.LayoutSystem;
using System.Collections;


namespace RTE.Converters.Html
{
	internal class Elem_colgroup : HtmlElement
	{
		
		public Elem_colgroup(XmlNode node) : base(node)
		{
			StyleNameValues = ParseStyle(node);
			foreach (XmlNode n in node.ChildNodes)
			{ ChildNodes.Add(CreateFromXmlNode(n)); }
		}
		public Elem_colgroup()
		{
			Tag="colgroup";
			this.OutputFormat=OutputFormat.Tree;;

		}


		/// <summary>
		/// Returns null, so the converted col children are never turned into items either.
		/// </summary>
		public override DocumentItem CreateDocumentItem(ItemContainer container)
		{
			return null;

		}
		public override Hashtable CreateAttributes()
		{
			Hashtable hash = base.CreateAttributes();
			return hash;
		}
	}
}
