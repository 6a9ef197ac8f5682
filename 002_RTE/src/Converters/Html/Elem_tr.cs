namespace RTE.Converters.Html
{
	using System.Xml;

	using RTE.Converters.CodeLib;
	using RTE.Converters.LayoutSystem;
	
	/*
	 * Parses <tr>-Element.
	 */
	internal class Elem_tr : HtmlElement
	{
		#region Attributes

		/*
		 *  Defines the horizontal alignment of cell text.
		 */
		public RTE.Converters.LayoutSystem.Alignment align ;

		/*
		 *  Defines the vertical alignment of cell text.
		 */
		public RTE.Converters.LayoutSystem.Alignment valign ;
		#endregion Attributes

		#region Contructor
		/*
		 * Constructor not specified element from HTML
		 */
		public Elem_tr() : base()
		{
			base.Tag = "tr";
			OutputFormat = OutputFormat.Tree;
			align = RTE.Converters.LayoutSystem.Alignment.Left;
			valign = RTE.Converters.LayoutSystem.Alignment.Left;
		}

		/*
		 * Constructor. Initialize the contents of the item
		 */
		public Elem_tr(XmlNode node) : base(node)
		{
			align   = GetalignAttribute(  node, "align" );
			valign  = GetalignAttribute(  node, "valign" );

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
			// The row keeps no align or valign in the layout; those values stay on this element
			// and reach output only through CreateAttributes.
			TableRow res	= new TableRow();
			res.Parent 				 = container;

			// Cells are built with the row as their container.
			foreach( HtmlElement htmlItem in ChildNodes )
				res.Add( htmlItem.CreateDocumentItem( res ) );
			
			return res;
		}

		/*
		 * Create attributes for the element <tr>
		 */
		public override System.Collections.Hashtable CreateAttributes()
		{
			System.Collections.Hashtable attributes = base.CreateAttributes();
			
			// An align already present in the base attributes is replaced, because Hashtable.Add
			// would throw on a duplicate key.
			if( align != RTE.Converters.LayoutSystem.Alignment.Left ) 
				if( attributes.ContainsKey( "align" ) )
					attributes["align"] = ( align ).ToString();
				else
					attributes.Add( "align", ( align ).ToString() );
			
			// valign is replaced the same way, for the same duplicate-key reason.
			if( valign != RTE.Converters.LayoutSystem.Alignment.Left ) 
				if( attributes.ContainsKey( "valign" ) )
					attributes["valign"] = ( valign ).ToString();
				else
					attributes.Add( "valign", ( valign ).ToString() );

			return attributes;
		}
		#endregion Methods
	}
}
