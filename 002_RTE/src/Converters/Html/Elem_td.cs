namespace RTE.Converters.Html
{
	using System;
	using System.Xml;
	using System.Web.UI.WebControls;
	using System.Collections;
	
	using RTE.Converters.CodeLib;
	using RTE.Converters.LayoutSystem;
	
	/*
	 * Parses <td>-Element.
	 */
	internal class Elem_td : HtmlElement
	{
		#region Attributes

		/*
		 *  Used to indent the text or other elements in the column vertically (horizontally)
		 */
		public RTE.Converters.LayoutSystem.Alignment align;

		/*
		 *  Specifies the number of merged columns
		 */
		public int colspan;
		
		/*
		 *  Specifies the number of merged rows
		 */
		public int rowspan;

		/*
		 *  Used to indent the text or other elements in the column vertically.
		 */
		public RTE.Converters.LayoutSystem.Alignment valign;
		#endregion Attributes

		#region Contructor
		/*
		 * Constructor not specified element from HTML
		 */
		public Elem_td() : base()
		{
			base.Tag = "td";
			OutputFormat = OutputFormat.Block;
			align = RTE.Converters.LayoutSystem.Alignment.Left;
			colspan = 1;
			rowspan = 1;
			valign = RTE.Converters.LayoutSystem.Alignment.Left;
		}

		/*
		 * Constructor. Initialize the contents of the item
		 */
		public Elem_td(XmlNode node) : base(node)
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
			
			// Horizontal and vertical alignment are OR-ed into one Alignment value, so both fit in
			// the single Align field.
			res.OwnStyle.Align = align|valign;
			
			// The cell width is taken only from an absolute CSS width; a percentage leaves Width
			// unset. For example, 80px gives 80.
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

			// Cell content is built with the cell as its container.
			foreach( HtmlElement htmlItem in ChildNodes )
				res.Add( htmlItem.CreateDocumentItem( res ) );
			
			return res;
		}

		/*
		 * Create a table attributes with their values for the element <td>
		 */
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
