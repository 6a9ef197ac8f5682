/*
 * Parses a param element's inline style but not its child nodes. CreateDocumentItem returns null,
 * so the element has no layout item.
 */
using System.Collections;
using RTE.Converters.LayoutSystem;
using System.Xml;

namespace RTE.Converters.Html
{
	internal class Elem_param : HtmlElement
	{
		public Elem_param(XmlNode node) : base(node)
		{
			StyleNameValues = ParseStyle(node);
		}

		public Elem_param()
		{
			Tag = "param";
			OutputFormat = OutputFormat.Tree;
		}

		public override DocumentItem CreateDocumentItem(ItemContainer container)
		{
			return null;
		}
		
		public override Hashtable CreateAttributes()
		{
			Hashtable dict = base.CreateAttributes();
			return dict;
		}

    }
}
