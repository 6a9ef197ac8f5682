/*
 * Turns an hr element into an empty Picture attached to the given container. The XML constructor
 * reads only the inline style and never converts child nodes. The Picture gets no path, size or
 * style from the element.
 */
using System.Collections;
using RTE.Converters.LayoutSystem;
using System.Xml;

namespace RTE.Converters.Html
{
	internal class Elem_hr : HtmlElement
	{
		public Elem_hr(XmlNode node) : base(node)
		{
			StyleNameValues = ParseStyle(node);
		}

		public Elem_hr()
		{
			Tag = "hr";
			OutputFormat = OutputFormat.Tree;
		}

		public override DocumentItem CreateDocumentItem(ItemContainer container)
		{
			Picture picture = new Picture();
			picture.Parent = container;
			return picture;
		}
		
		public override Hashtable CreateAttributes()
		{
			Hashtable dict = base.CreateAttributes();
			return dict;
		}

    }
}
