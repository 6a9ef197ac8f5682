/*
 * Maps an h4 element to a bold heading paragraph. The XML constructor parses the element's inline
 * style and converts each child node. CreateDocumentItem then builds a Paragraph tagged h4 and
 * adds each converted child to it.
 */
using System.Drawing;
using System.Collections;
using RTE.Converters.LayoutSystem;
using System.Xml;

namespace RTE.Converters.Html
{
	internal class Elem_h4 : HtmlElement
	{
		public Elem_h4(XmlNode node) : base(node)
		{
			StyleNameValues = ParseStyle(node);
			foreach (XmlNode child in node.ChildNodes)
				ChildNodes.Add(CreateFromXmlNode(child));
		}

		public Elem_h4()
		{
			Tag = "h4";
			OutputFormat = OutputFormat.Block;
		}

		public override DocumentItem CreateDocumentItem(ItemContainer container)
		{
			Paragraph par = new Paragraph();
			par.Parent = container;
			par.Tag = "h4";
			// The heading look is fixed at size 16 bold and is set directly, not taken from the
			// parsed inline style.
			par.OwnStyle.FontSize = (float) 16; 
			par.OwnStyle.FontStyle = FontStyle.Bold;
			foreach (HtmlElement child in ChildNodes)
				par.Add(child.CreateDocumentItem(par));
			return par;
		}
		
		public override Hashtable CreateAttributes()
		{
			Hashtable dict = base.CreateAttributes();
			return dict;
		}

    }
}
