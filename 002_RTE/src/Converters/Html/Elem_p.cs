/*
 * Converts a p element into a Paragraph tagged p. Alignment comes from the align attribute first,
 * then the inline item and paragraph styles are applied, and then each child is converted into the
 * paragraph. CreateAttributes emits align only when it is not Left.
 */
using System.Collections;
using RTE.Converters.LayoutSystem;
using System.Xml;

namespace RTE.Converters.Html
{
	internal class Elem_p : HtmlElement
	{
		public Alignment align;

		public Elem_p(XmlNode node) : base(node)
		{
			align = GetalignAttribute(node, "align");
			StyleNameValues = ParseStyle(node);
			foreach (XmlNode child in node.ChildNodes)
				ChildNodes.Add(CreateFromXmlNode(child));
		}

		public Elem_p()
		{
			Tag = "p";
			OutputFormat = OutputFormat.Block;
			align = Alignment.Left;
		}

		public override DocumentItem CreateDocumentItem(ItemContainer container)
		{
			Paragraph paragraph = new Paragraph();
			paragraph.Tag = "p";
			paragraph.Parent = container;
			paragraph.OwnStyle.Align = align;
			HtmlElement.SetItemStyle(paragraph.OwnStyle, StyleNameValues);
			// Both style calls run after the align attribute is copied, so an alignment set from
			// the inline style replaces the attribute's value.
			HtmlElement.SetParagraphStyle(paragraph.OwnStyle, StyleNameValues);
			foreach (HtmlElement child in ChildNodes)
				paragraph.Add(child.CreateDocumentItem(paragraph));
			return paragraph;
		}
		
		public override Hashtable CreateAttributes()
		{
			Hashtable dict = base.CreateAttributes();
			// Left is the parameterless constructor's default, so it is omitted. Center, for
			// example, is written as align=Center using the enum name.
			if (align != Alignment.Left)
			{
				AddAttribute(dict, "align", align.ToString());
			}
			return dict;
		}
    }
}
