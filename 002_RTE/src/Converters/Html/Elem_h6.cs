/*
 * Maps an h6 element to a bold heading paragraph. The XML constructor parses the element's inline
 * style and converts each child node. CreateDocumentItem then builds a Paragraph tagged h6 and
 * adds each converted child to it.
 */
using System.Drawing;
using System.Collections;
using RTE.Converters.LayoutSystem;
using System.Xml;

namespace RTE.Converters.Html
{
	internal class Elem_h6 : HtmlElement
	{
		public Elem_h6(XmlNode node) : base(node)
		{
			StyleNameValues = ParseStyle(node);
			foreach (XmlNode child in node.ChildNodes)
				ChildNodes.Add(CreateFromXmlNode(child));
		}

		public Elem_h6()
		{
			Tag = "h6";
			OutputFormat = OutputFormat.Block;
		}

		public override DocumentItem CreateDocumentItem(ItemContainer container)
		{
			Paragraph par = new Paragraph();
			par.Parent = container;
			par.Tag = "h6";
			// Size 10 bold is the smallest of the h4 to h6 headings (16, 13, 10) and is set
			// regardless of inline style.
			par.OwnStyle.FontSize = (float) 10; 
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
