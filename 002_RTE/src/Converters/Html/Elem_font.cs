/*
 * Holds an HTML font element's color, face and size. The constructor reads them from attributes
 * and converts each child node. CreateDocumentItem stores the values as RichText attributes and
 * nests the children. CreateAttributes writes the values back out as HTML attribute strings.
 */
using System.Xml;
using RTE.Converters.LayoutSystem;
using System.Drawing;
using System.Collections;


namespace RTE.Converters.Html
{
	internal class Elem_font : HtmlElement

	{
		public Color color;
		public string face;
		public float size;
		
		public Elem_font(XmlNode node) : base(node)
		{
			color=GetcolorAttribute(node, "color");
			face=GetstringAttribute(node, "face");
			size=GetfontsizeAttribute(node, "size");
			StyleNameValues = ParseStyle(node);

			foreach (XmlNode n in node.ChildNodes)
			{ ChildNodes.Add(CreateFromXmlNode(n)); }
		}
		public Elem_font()
		{
			Tag="font";
			this.OutputFormat=OutputFormat.Inline;

			// Color.Empty, null and 0 mark values as unset; both output methods check these
			// markers.
			color = Color.Empty;
			face =null;
			size =0;
		}


		public override DocumentItem CreateDocumentItem(ItemContainer container)
		{
			RichText a = new RTE.Converters.LayoutSystem.RichText();
			a.Parent = container;
			// Face and size are stored even when unset, so the RichText may carry a null name or a
			// zero size. Color is stored only when one was given.
			a.Attributes["name"] = face;
			a.Attributes["size"] = size;
			if (color != Color.Empty) a.Attributes["color"] = color;
			// Children are created against the outer container rather than this RichText.
			foreach (HtmlElement o in ChildNodes)
			{
				a.Add(o.CreateDocumentItem(container));
			}
			return a;
		}
		public override Hashtable CreateAttributes()
		{
			Hashtable hash = base.CreateAttributes();
			// Only set values are emitted; color is converted through ColorTranslator.ToHtml and
			// size through its default ToString.
			if(color != Color.Empty){AddAttribute(hash , "color" , ColorTranslator.ToHtml(color));}
			if(face != null){AddAttribute(hash , "face" , face.ToString());}
			if(size != 0){AddAttribute(hash , "size" , size.ToString());}
			return hash;
		}
	}
}
