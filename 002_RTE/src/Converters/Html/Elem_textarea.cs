namespace RTE.Converters.Html
{
	using System.Xml;

	using RTE.Converters.CodeLib;
	using RTE.Converters.LayoutSystem;
	
	/*
	 * Parses <textarea>-Element.
	 */
	internal class Elem_textarea : HtmlElement
	{
		#region Constructor
		/*
		 * Constructor not specified element from HTML
		 */
		public Elem_textarea() : base()
		{
			base.Tag = "textarea";
			OutputFormat = OutputFormat.Tree;
		}

		/*
		 * Constructor. Initialize the contents of the item
		 */
		public Elem_textarea(XmlNode node) : base(node)
		{
			base.StyleNameValues = ParseStyle( node );
			 
			// Children are still parsed, even though nothing below a textarea reaches the layout.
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
			// A textarea has no layout counterpart: callers receive null instead of an item.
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
