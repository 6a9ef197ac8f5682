/*
 * Turns a parsed <u> node into an inline RichText run that carries the node's own CSS style plus
 * underlining; the XML constructor converts each child node recursively, and CreateDocumentItem
 * builds the children against the outer container.
 */
namespace RTE.Converters.Html
{
	using System.Xml;
	using System.Drawing;

	using RTE.Converters.CodeLib;
	using RTE.Converters.LayoutSystem;
	
	/*
	 * Parses <u>-Element.
	 */
	internal class Elem_u : HtmlElement
	{
		#region Contructor
		/*
		 * Constructor not specified element from HTML
		 */
		public Elem_u() : base()
		{
			base.Tag = "u";
			OutputFormat = OutputFormat.Inline;
		}

		/*
		 * Constructor. Initialize the contents of the item
		 */
		public Elem_u(XmlNode node) : base(node)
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
			// Underlining is recorded twice, as an attribute and as a font-style flag.
			res.Attributes["underline"] = true;
			SetItemStyle( res.OwnStyle, StyleNameValues );
			// This runs after SetItemStyle so the OR adds underline to whatever font style the CSS
			// set, instead of being overwritten by it.
			res.OwnStyle.FontStyle |= FontStyle.Underline;
			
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
