/*
 * Represents an HTML base element that yields no layout item.
 */
using System.Xml;
using RTE.Converters.LayoutSystem;
using System.Collections;


namespace RTE.Converters.Html
{
	internal class Elem_base : HtmlElement
	{
		
		public Elem_base(XmlNode node) : base(node)
		{
			StyleNameValues = ParseStyle(node);
		}
		public Elem_base()
		{
			Tag="base";
			this.OutputFormat=OutputFormat.Tree;

		}


		/// <summary>
		/// Always returns null, so nothing is added to the layout for this tag.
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
