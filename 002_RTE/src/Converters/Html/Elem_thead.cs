namespace RTE.Converters.Html
{
	using System.Xml;

	using RTE.Converters.CodeLib;
	using RTE.Converters.LayoutSystem;
	
	/*
	 * Parses <thead>-Element.
	 */
	internal class Elem_thead : HtmlElement
	{
		#region Contructor
		/*
		 * Constructor not specified element from HTML
		 */
		public Elem_thead() : base()
		{
			base.Tag = "thead";
			OutputFormat = OutputFormat.Tree;
		}

		/*
		 * Constructor. Initialize the contents of the item
		 */
		public Elem_thead(XmlNode node) : base(node)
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
			// A header group becomes the same plain Box as tbody and tfoot. Its rows are built
			// with this Box as container.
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
