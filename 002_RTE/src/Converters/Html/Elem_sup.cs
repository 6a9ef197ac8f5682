/*
 * Turns a parsed <sup> node into an inline RichText run: the XML constructor converts each child
 * node recursively, and CreateDocumentItem wraps the children's layout items in a smaller run
 * shifted by a negative amount.
 */
namespace RTE.Converters.Html
{
	using System.Xml;

	using RTE.Converters.CodeLib;
	using RTE.Converters.LayoutSystem;
	
	/*
	 * Parses <sup>-Element.
	 */
	internal class Elem_sup : HtmlElement
	{
		#region Contructor
		/*
		 * Constructor not specified element from HTML
		 */
		public Elem_sup() : base()
		{
			base.Tag = "sup";
			OutputFormat = OutputFormat.Inline;
		}

		/*
		 * Constructor. Initialize the contents of the item
		 */
		public Elem_sup(XmlNode node) : base(node)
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
			RichText res = new RichText();
			res.Parent = container;
			res.Attributes[ "size" ]  = container.ItemStyle.FontSize * 0.6f; 
			// The shift is negated, unlike Elem_sub; with a 12-point container font the size is
			// 7.2 and the shift is -8.4.
			res.Attributes[ "shift" ] = -container.ItemStyle.FontSize * 0.7f; 

			foreach( HtmlElement htmlItem in ChildNodes )
				res.Add( htmlItem.CreateDocumentItem( container ) );
			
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
