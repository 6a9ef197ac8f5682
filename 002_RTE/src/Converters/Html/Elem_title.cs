namespace RTE.Converters.Html
{
	using System.Xml;

	using RTE.Converters.CodeLib;
	using RTE.Converters.LayoutSystem;
	
	/*
	 * Parses <title>-Element.
	 */
	internal class Elem_title : HtmlElement
	{
		#region Constructor
		/*
		 * Constructor not specified element from HTML
		 */
		public Elem_title() : base()
		{
			base.Tag = "title";
			// The title is parsed for its text only.
			OutputFormat = OutputFormat.Block;
		}

		/*
		 * Constructor. Initialize the contents of the item
		 */
		public Elem_title(XmlNode node) : base(node)
		{
			base.StyleNameValues = ParseStyle( node );
			 
			foreach( XmlNode child in node.ChildNodes )
				ChildNodes.Add( CreateFromXmlNode( child ) );
		}		
		#endregion Constructor

		#region Methods
		/*
		 * Create a new element in the layout
		 */
		public override DocumentItem CreateDocumentItem( ItemContainer container )
		{
			// No layout item is produced. On output, HtmlGenerator rebuilds the title from
			// Document.Title.
			return null;
		}

		public override System.Collections.Hashtable CreateAttributes()
		{
			System.Collections.Hashtable attributes = base.CreateAttributes();

			return attributes;
		}
		#endregion Methods
	}
}
