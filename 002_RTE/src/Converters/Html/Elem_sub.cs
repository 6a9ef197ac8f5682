/*
 * Turns a parsed <sub> node into an inline RichText run: the XML constructor converts each child
 * node recursively, and CreateDocumentItem wraps the children's layout items in a run sized and
 * shifted from the container's font size.
 */
namespace RTE.Converters.Html
{
	using System.Xml;

	using RTE.Converters.CodeLib;
	using RTE.Converters.LayoutSystem;
	
	/*
	 * Parses <sub>-Element.
	 */
	internal class Elem_sub : HtmlElement
	{
		#region Contructor
		/*
		 * Constructor not specified element from HTML
		 */
		public Elem_sub() : base()
		{
			base.Tag = "sub";
			OutputFormat = OutputFormat.Inline;
		}

		/*
		 * Constructor. Initialize the contents of the item
		 */
		public Elem_sub(XmlNode node) : base(node)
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
			// With a 12-point container font the run gets size 7.2 and shift 3.6; Elem_sup uses
			// the opposite sign for its shift.
			res.Attributes[ "size" ]  = container.ItemStyle.FontSize * 0.6f; 
			res.Attributes[ "shift" ] = container.ItemStyle.FontSize * 0.3f; 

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
