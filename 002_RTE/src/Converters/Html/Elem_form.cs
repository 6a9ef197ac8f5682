/*
 * Converts an HTML form element into a plain Box. Each child becomes a nested item.
 */
using System.Xml;
using RTE.Converters.LayoutSystem;
using System.Collections;


namespace RTE.Converters.Html
{
	internal class Elem_form : HtmlElement
	{
		
		public Elem_form(XmlNode node) : base(node)
		{
			StyleNameValues = ParseStyle(node);
			foreach (XmlNode n in node.ChildNodes)
			{ ChildNodes.Add(CreateFromXmlNode(n)); }
		}
		public Elem_form()
		{
			Tag="form";
			this.OutputFormat=OutputFormat.Tree;

		}


		/// <summary>
		/// No style is applied to the Box; it only groups the children, which are built with it as
		/// their container.
		/// </summary>
		public override DocumentItem CreateDocumentItem(ItemContainer container)
		{
			Box a = new RTE.Converters.LayoutSystem.Box();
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
