namespace RTE.Converters.Html
{
	using System.Xml;

	using RTE.Converters.CodeLib;
	using RTE.Converters.LayoutSystem;
	
	/*
	 * Parses <style>-Element.
	 */
	internal class Elem_style : HtmlElement
	{
		#region Contructor
		/*
		 * Constructor not specified element from HTML
		 */
		public Elem_style() : base()
		{
			base.Tag = "style";
			OutputFormat = OutputFormat.Tree;
		}

		/*
		 * Constructor. Initialize the contents of the item
		 */
		public Elem_style(XmlNode node) : base(node)
		{
			base.StyleNameValues = ParseStyle( node );
			 
			foreach( XmlNode child in node.ChildNodes )
				ChildNodes.Add( CreateFromXmlNode( child ) );
		}		
		#endregion Contructor

		#region Methods
		/*
		 * Create a new element in the layout
		 */
		public override DocumentItem CreateDocumentItem( ItemContainer container )
		{
			// A style element becomes a PlainText holder. Its children are created with the outer
			// container passed in, not this PlainText, so their style lookups start from the
			// container.
			PlainText res = new PlainText();
			res.Parent = container;

			foreach( HtmlElement htmlItem in ChildNodes )
				res.Add( htmlItem.CreateDocumentItem( container ) );
			
			return res;
		}

		/// <summary>
		/// Nothing is added to the base attributes; a style element writes no attributes of its
		/// own.
		/// </summary>
		public override System.Collections.Hashtable CreateAttributes()
		{
			System.Collections.Hashtable attributes = base.CreateAttributes();

			return attributes;
		}
		#endregion Methods
	}
}
