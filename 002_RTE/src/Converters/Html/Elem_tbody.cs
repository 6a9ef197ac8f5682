namespace RTE.Converters.Html
{
	using System.Xml;

	using RTE.Converters.CodeLib;
	using RTE.Converters.LayoutSystem;
	
	/*
	 * Parses <tbody>-Element.
	 */
	internal class Elem_tbody : HtmlElement
	{
		#region Contructor
		/*
		 * Constructor not specified element from HTML
		 */
		public Elem_tbody() : base()
		{
			base.Tag = "tbody";
			OutputFormat = OutputFormat.Tree;
		}

		/*
		 * Constructor. Initialize the contents of the item
		 */
		public Elem_tbody(XmlNode node) : base(node)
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
			// A row group becomes a plain Box with no attributes of its own. Its rows are built
			// with this Box as their container.
			Box res = new Box();
			res.Parent = container;

			foreach( HtmlElement htmlItem in ChildNodes )
				res.Add( htmlItem.CreateDocumentItem( res ) );
			
			return res;
		}

		public override System.Collections.Hashtable CreateAttributes()
		{
			System.Collections.Hashtable attributes = base.CreateAttributes();

			return attributes;

		}
		#endregion Methods
	}
}
