namespace RTE.Converters.Html
{
	using System.Xml;

	using RTE.Converters.CodeLib;
	using RTE.Converters.LayoutSystem;
	
	/*
	 * Parses <ul>-Element.
	 */
	internal class Elem_ul : HtmlElement
	{
		#region Attributes

		/*
		 *  Specifies the shape for the <li> element
		 */
		public string type;
		#endregion Attributes

		#region Contructor
		/*
		 * Constructor not specified element from HTML
		 */
		public Elem_ul() : base()
		{
			base.Tag = "ul";
			OutputFormat = OutputFormat.Tree;
			// A null type means no type attribute was given, and CreateAttributes then writes
			// none.
			type = null;
		}

		/*
		 * Constructor. Initialize the contents of the item
		 */
		public Elem_ul(XmlNode node) : base(node)
		{
			type = GetstringAttribute( node, "type" );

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
			List res = new List();
			res.Parent 				 = container;
			// The leading symbol comes from the type attribute first; any symbol SetListStyle sets
			// afterwards replaces it.
			res.OwnStyle.LeadingSymbol = GetUnOrderedListLeadingSymbol(type);
			SetListStyle(res.OwnStyle, StyleNameValues); 	

			foreach( HtmlElement htmlItem in ChildNodes )
				res.Add( htmlItem.CreateDocumentItem( res ) );

			return res;
		}

		/*
		 * Create attributes for the element <ul>
		 */
		public override System.Collections.Hashtable CreateAttributes()
		{
			System.Collections.Hashtable attributes = base.CreateAttributes();
			
			// A type already in the base attributes is replaced, because Hashtable.Add would throw
			// on a duplicate key.
			if( null != type )
				if( attributes.ContainsKey( "type" ) )
					attributes["type"] = ( type).ToString();
				else
					attributes.Add( "type", ( type ).ToString() );

			return attributes;
		}
		#endregion Methods
	}
}
