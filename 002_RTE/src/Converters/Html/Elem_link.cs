/*
 * Keeps a link element's charset, rel and type attributes but produces no layout item, because
 * CreateDocumentItem returns null. CreateAttributes writes back only the attributes that were
 * present on the source node.
 */
using System.Collections;
using RTE.Converters.LayoutSystem;
using System.Xml;

namespace RTE.Converters.Html
{
	internal class Elem_link : HtmlElement
	{
		/// <summary>
		/// A null field means the attribute was absent. The parameterless constructor sets all
		/// three fields to null, so CreateAttributes emits none of them.
		/// </summary>
		public string charset;
		public string rel;
		public string type;

		public Elem_link(XmlNode node) : base(node)
		{
			charset = GetstringAttribute(node, "charset");
			rel = GetstringAttribute(node, "rel");
			type = GetstringAttribute(node, "type");
			StyleNameValues = ParseStyle(node);
		}

		public Elem_link()
		{
			Tag = "link";
			OutputFormat = OutputFormat.Tree;
			charset = null;
			rel = null;
			type = null;
		}

		public override DocumentItem CreateDocumentItem(ItemContainer container)
		{ 
			return null;
		}
		
		public override Hashtable CreateAttributes()
		{
			Hashtable dict = base.CreateAttributes();
			if (charset != null)
			{
				AddAttribute(dict, "charset", charset.ToString());
			}
			if (rel != null)
			{
				AddAttribute(dict, "rel", rel.ToString());
			}
			if (type != null)
			{
				AddAttribute(dict, "type", type.ToString());
			}
			return dict;
		}

    }
}
