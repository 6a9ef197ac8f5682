namespace RTE.Converters.Html
{
	using System;
	using System.Xml;
	using System.Web.UI.WebControls;

	using RTE.Converters.CodeLib;
	using RTE.Converters.LayoutSystem;
	
	/*
	 * Parses <th>-Element.
	 */
	internal class Elem_th : HtmlElement
	{
		#region Attributes

		/*
		 *  Defines the horizontal alignment of cell text.
		 */
		public RTE.Converters.LayoutSystem.Alignment align ;

		/*
		 *  Specifies the number of columns that the cell occupies.
		 */
		public int colspan ;
		
		/*
		 *  Specifies the number of rows that the cell occupies.
		 */
		public int rowspan ;

		/*
		 *  Defines the vertical alignment of cell text.
		 */
		public RTE.Converters.LayoutSystem.Alignment valign ;
		#endregion Attributes

		#region Contructor
		/*
		 * Constructor not specified element from HTML
		 */
		public Elem_th() : base()
		{
			base.Tag = "th";
			OutputFormat = OutputFormat.Block;
			align = RTE.Converters.LayoutSystem.Alignment.Left;
			colspan = 1;
			rowspan = 1;
			valign = RTE.Converters.LayoutSystem.Alignment.Left;
		}

		/*
		 * Constructor. Initialize the contents of the item
		 */
		public Elem_th(XmlNode node) : base(node)
		{
			align   = GetalignAttribute(  node, "align" );
			// colspan and rowspan default to 1, the value CreateAttributes treats as unset.
			colspan = GetintegerAttribute( node, "colspan", 1 );
			rowspan = GetintegerAttribute( node, "rowspan", 1 );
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
			RTE.Converters.LayoutSystem.TableCell res	= new RTE.Converters.LayoutSystem.TableCell();
			res.Parent  	= container;
			
			// Header cells map to the same TableCell as td. align and valign are OR-ed into one
			// Alignment value.
			res.OwnStyle.Align = align|valign;
			
			// The cell width is taken only from an absolute CSS width; a percentage leaves Width
			// unset.
			if (StyleNameValues.ContainsKey("width"))
				if (StyleNameValues[("width")].ToString().IndexOf("%")==-1)
					try
					{
						res.Width    			 = (float) Unit.Parse(StyleNameValues[("width")].ToString()).Value; 
					}
					catch (FormatException)
					{
						// A keyword width such as auto keeps the attribute value.
					}
			
			// These run after the alignment assignment, so any alignment they set on OwnStyle
			// replaces align|valign.
			SetItemStyle(res.OwnStyle, StyleNameValues); 	
			SetBoxStyle(res.OwnStyle, StyleNameValues); 	

			foreach( HtmlElement htmlItem in ChildNodes )
				res.Add( htmlItem.CreateDocumentItem( res ) );
			
			return res;
		}

		public override System.Collections.Hashtable CreateAttributes()
		{
			System.Collections.Hashtable attributes = base.CreateAttributes();
			
			// align and valign are written only when not Left; colspan and rowspan only when not
			// 1.
			if( align != RTE.Converters.LayoutSystem.Alignment.Left )
				AddAttribute( attributes, "align", ( align ).ToString() );
			
			if( colspan != 1 )
				AddAttribute( attributes, "colspan", colspan.ToString() );
			
			if( rowspan != 1 )
				AddAttribute( attributes, "rowspan", rowspan.ToString() );
			
			if( valign != RTE.Converters.LayoutSystem.Alignment.Left )
				AddAttribute( attributes, "valign", ( valign ).ToString() );

			return attributes;
		}
		#endregion Methods
	}
}
