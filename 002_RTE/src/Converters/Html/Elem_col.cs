/*
 * Represents an HTML col element that reads only its style and produces no layout item.
 */
using System.Xml;
using RTE.Converters.LayoutSystem;
using System.Collections;


namespace RTE.Converters.Html
{
	internal class Elem_col : HtmlElement
	{
		
		public Elem_col(XmlNode node) : base(node)
		{
			StyleNameValues = ParseStyle(node);
		}
		public Elem_col()
		{
			Tag="col";
			this.OutputFormat=OutputFormat.Tree;;

		}


		/// <summary>
		/// Always returns null, so a col adds nothing to the layout.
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
