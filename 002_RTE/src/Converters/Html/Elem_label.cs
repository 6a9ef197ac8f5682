/*
 * Wraps a label element's converted children in a RichText attached to the given container. The
 * label sets no style of its own on that RichText. Each child is created with the outer container
 * passed in and is then added to the RichText.
 */
using System.Collections;
using RTE.Converters.LayoutSystem;
using System.Xml;

namespace RTE.Converters.Html
{
	internal class Elem_label : HtmlElement
	{
		public Elem_label(XmlNode node) : base(node)
		{
			StyleNameValues = ParseStyle(node);
			foreach (XmlNode child in node.ChildNodes)
				ChildNodes.Add(CreateFromXmlNode(child));
		}

		public Elem_label()
		{
			Tag = "label";
			OutputFormat = OutputFormat.Tree;
		}

		public override DocumentItem CreateDocumentItem(ItemContainer container)
		{
			RichText rt = new RichText();
			rt.Parent = container;
			foreach (HtmlElement child in ChildNodes)
				rt.Add(child.CreateDocumentItem(container));
			return rt;
		}
		
		public override Hashtable CreateAttributes()
		{
			Hashtable dict = base.CreateAttributes();
			return dict;
		}

    }
}
