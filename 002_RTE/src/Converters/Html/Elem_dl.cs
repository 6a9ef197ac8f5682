/*
 * Converts an HTML dl element into a layout List. Each child, typically dt and dd paragraphs, is
 * added to it.
 */
using System.Collections.Generic;
using System.Xml;
using RTE.Converters.LayoutSystem;
using System.Collections;


namespace RTE.Converters.Html
{
	internal class Elem_dl : HtmlElement
	{
		
		public Elem_dl(XmlNode node) : base(node)
		{
			StyleNameValues = ParseStyle(node);
			foreach (XmlNode n in node.ChildNodes)
			{ ChildNodes.Add(CreateFromXmlNode(n)); }
		}
		public Elem_dl()
		{
			Tag="dl";
			this.OutputFormat=OutputFormat.Tree;

		}




		/// <summary>
		/// Children are built with the List as their container. Any child that returns null, such
		/// as a base element, is still passed to Add.
		/// </summary>
		public override DocumentItem CreateDocumentItem(ItemContainer container)
		{

			List a = new RTE.Converters.LayoutSystem.List();
			a.Parent = container;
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
