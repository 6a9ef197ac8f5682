/*
 * Holds an HTML basefont element's color, face and size. The constructor reads them from
 * attributes. CreateDocumentItem turns them into an empty RichText's attributes. CreateAttributes
 * writes them back as HTML attribute strings.
 */
using System.Xml;
using RTE.Converters.LayoutSystem;
using System.Drawing;
using System.Collections;


namespace RTE.Converters.Html
{
	internal class Elem_basefont : HtmlElement
	{
		public Color color;
		public string face;
		public float size;
		
		public Elem_basefont(XmlNode node) : base(node)
		{
			color=GetcolorAttribute(node, "color");
			face=GetstringAttribute(node, "face");
			size=GetfontsizeAttribute(node, "size");
			StyleNameValues = ParseStyle(node);
		}
		public Elem_basefont()
		{
			Tag="basefont";
			this.OutputFormat=OutputFormat.Block;
			// Color.Empty, null and 0 act as "not set" markers that both output methods test
			// before emitting a value.
			color = Color.Empty;
			face =null;
			size =0;

		}

		public override DocumentItem CreateDocumentItem(ItemContainer container)
		{
			RichText a = new RTE.Converters.LayoutSystem.RichText();
			a.Parent = container;
			// Face and size are written unconditionally, so a missing face yields a null "name"
			// entry and an absent size yields 0.
			a.Attributes["name"] = face;
			a.Attributes["size"] = size;
			if (color != Color.Empty) a.Attributes["color"] = color;
			return a;

		}
		public override Hashtable CreateAttributes()
		{
			Hashtable hash = base.CreateAttributes();
			// Only set values are emitted; color is serialized through ColorTranslator.ToHtml.
			if(color != Color.Empty){AddAttribute(hash , "color" , ColorTranslator.ToHtml(color));}
			if(face != null){AddAttribute(hash , "face" , face.ToString());}
			if(size != 0){AddAttribute(hash , "size" , size.ToString());}
			return hash;
		}
	}
}
