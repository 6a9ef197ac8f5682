/*
 * Converts an HTML fieldset element into a Box. The element's inline item and box styles are
 * applied to the Box, and each child becomes a nested item.
 */
using System.Xml;
using RTE.Converters.LayoutSystem;
using System.Collections;


namespace RTE.Converters.Html
{
	internal class Elem_fieldset : HtmlElement
	{
		
		public Elem_fieldset(XmlNode node) : base(node)
		{
			StyleNameValues = ParseStyle(node);
			foreach (XmlNode n in node.ChildNodes)
			{ ChildNodes.Add(CreateFromXmlNode(n)); }
		}
		public Elem_fieldset()
		{
			Tag="fieldset";
			this.OutputFormat=OutputFormat.Tree;

		}


		/// <summary>
		/// Produces no border or legend of its own. Any frame comes only from the inline style
		/// through SetBoxStyle.
		/// </summary>
		public override DocumentItem CreateDocumentItem(ItemContainer container)
		{
			Box a = new RTE.Converters.LayoutSystem.Box();
			a.Parent = container;


			
			SetItemStyle(a.OwnStyle, StyleNameValues);
			SetBoxStyle(a.OwnStyle, StyleNameValues);

			foreach (HtmlElement o in ChildNodes)
			{
				a.Add(o.CreateDocumentItem(a));
			}
			return a;
		}
		public override Hashtable CreateAttributes()
		{
			Hashtable hash = base.CreateAttributes();
			return hash;
		}
	}
}
