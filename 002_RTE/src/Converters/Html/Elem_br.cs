/*
 * Maps an HTML br element to a LineBreak item and reads no children.
 */
using System.Xml;
using RTE.Converters.LayoutSystem;
using System.Collections;


namespace RTE.Converters.Html
{
	internal class Elem_br : HtmlElement
	{
		
		public Elem_br(XmlNode node) : base(node)
		{
			StyleNameValues = ParseStyle(node);
		}
		public Elem_br()
		{
			Tag="br";
			this.OutputFormat=OutputFormat.Inline;

		}


		/// <summary>
		/// Returns a fresh LineBreak parented to the container, and no style is applied to it.
		/// </summary>
		public override DocumentItem CreateDocumentItem(ItemContainer container)
		{
			LineBreak a = new RTE.Converters.LayoutSystem.LineBreak();
			a.Parent = container;
			return a;

		}
		public override Hashtable CreateAttributes()
		{
			Hashtable hash = base.CreateAttributes();
			return hash;
		}
	}
}
