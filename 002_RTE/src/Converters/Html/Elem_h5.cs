/*
 * Maps an h5 element to a bold heading paragraph. The XML constructor parses the element's inline
 * style and converts each child node. CreateDocumentItem then builds a Paragraph tagged h5 and
 * adds each converted child to it.
 */
using System.Drawing;
using System.Collections;
using RTE.Converters.LayoutSystem;
using System.Xml;

namespace RTE.Converters.Html
{
	internal class Elem_h5 : HtmlElement
	{
		public Elem_h5(XmlNode node) : base(node)
		{
			StyleNameValues = ParseStyle(node);
			foreach (XmlNode child in node.ChildNodes)
				ChildNodes.Add(CreateFromXmlNode(child));
		}

		public Elem_h5()
		{
			Tag = "h5";
			OutputFormat = OutputFormat.Block;
		}

		public override DocumentItem CreateDocumentItem(ItemContainer container)
		{
			Paragraph par = new Paragraph();
			par.Parent = container;
			par.Tag = "h5";
			// The heading look is fixed at size 13 bold, between h4's 16 and h6's 10, and is not
			// taken from the inline style.
			par.OwnStyle.FontSize = (float) 13; 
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
