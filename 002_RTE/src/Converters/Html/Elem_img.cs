/*
 * Carries an img element's attributes into a Picture item and back out again as attributes. The
 * XML constructor reads alt, height, width, src and longdesc. CreateDocumentItem copies src and
 * the size onto the Picture and applies the inline style. CreateAttributes writes back only the
 * values that were present.
 */
using System.Collections;
using RTE.Converters.LayoutSystem;
using System.Xml;

namespace RTE.Converters.Html
{
	internal class Elem_img : HtmlElement
	{
		public string alt;
		/// <summary>
		/// Height and width use -1 to mean the attribute was absent; -1 is both the default passed
		/// to GetintegerAttribute and the parameterless constructor's value.
		/// </summary>
		public int height;
		public int width;
		public string src;
		public string longdesc;

		public Elem_img(XmlNode node) : base(node)
		{
			alt = GetstringAttribute(node, "alt");
			height = GetintegerAttribute(node, "height", -1);
			width = GetintegerAttribute(node, "width", -1);
			src = GetstringAttribute(node, "src");
			longdesc = GetstringAttribute(node, "longdesc");
			StyleNameValues = ParseStyle(node);
		}

		public Elem_img()
		{
			Tag = "img";
			OutputFormat = OutputFormat.Tree;
			alt = null;
			height = -1;
			width = -1;
			src = null;
			longdesc = null;
		}

		public override DocumentItem CreateDocumentItem(ItemContainer container)
		{
			Picture picture = new Picture();
			picture.Parent = container;
			picture.Path = src;
			picture.Width = width;
			picture.Height = height;
			HtmlElement.SetItemStyle(picture.OwnStyle, StyleNameValues);
			return picture;
		}
		
		public override Hashtable CreateAttributes()
		{
			Hashtable dict = base.CreateAttributes();
			if (alt != null)
			{
				AddAttribute(dict, "alt", alt.ToString());
			}
			// Only values that were set are emitted. For example, a height of 120 writes
			// height=120, while the -1 default writes nothing.
			if (height != -1)
			{
				AddAttribute(dict, "height", height.ToString());
			}
			if (width != -1)
			{
				AddAttribute(dict, "width", width.ToString());
			}
			if (src != null) 
			{
				AddAttribute(dict, "src", src.ToString());
			}
			if (longdesc != null)
			{
				AddAttribute(dict, "longdesc", longdesc.ToString());
			}
			return dict;
		}

    }
}
