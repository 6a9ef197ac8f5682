namespace RTE.Converters.Html
{
	using System;
	using System.Xml;
	using System.Web.UI.WebControls;
	using System.Drawing;
	using System.Collections;
	
	using RTE.Converters.CodeLib;
	using RTE.Converters.LayoutSystem;
	
	/*
	 * Parses <table>-Element.
	 */
	internal class Elem_table : HtmlElement
	{
		#region Attributes

		/*
		 *  Specifies the width of the layout element
		 */
		public float width;
		
		/*
		 *  Specifies a brief description of the table. For speech synthesizers and non-visual browsers
		 */
		public string summary;

		/*
		 *  Specifies the alignment of the table relative to its parent object, i.e. the document
		 */
		public RTE.Converters.LayoutSystem.Alignment align ;

		/*
		 *  Specifies the color of the background of the element table.
		 */
		public Color bgcolor ;

		/*
		 *  Specifies the thickness of the frame table.
		 */
		public int border;

		/*
		 *  Specifies the color of the frame.
		 */
		public Color bordercolor;

		/*
		 *  Specifies the size of indents for cells from left to right when you print.
		 */
		public int cellpadding;

		/*
		 *  Specifies the distance between the cells are displayed.
		 */
		public int cellspacing;
		#endregion Attributes

		#region Contructor
		/*
		 * Constructor not specified element from HTML
		 */
		public Elem_table() : base()
		{
			base.Tag	= "table";
			OutputFormat	= OutputFormat.Tree;
			width		= 0;
			summary		= null;
			align 		= RTE.Converters.LayoutSystem.Alignment.Left;
			bgcolor 	= Color.Empty;
			// These defaults are exactly the values CreateAttributes treats as unset, so a fresh
			// table writes no width, align, border, bordercolor, cellpadding or cellspacing
			// attributes.
			border 		= 1;
			bordercolor = Color.Black;
			// -1 marks cellpadding and cellspacing as not given; while they stay -1 they are left
			// out of the output.
			cellpadding = -1;
			cellspacing = -1;
		}

		/*
		 * Constructor. Initialize the contents of the item
		 */
		public Elem_table(XmlNode node) : base(node)
		{
			width			= GetlengthAttribute 	( node, "width" );
			summary			= GetstringAttribute 	( node, "summary" );
			align 			= GetalignAttribute 	( node, "align" );
			bgcolor 		= GetcolorAttribute 	( node, "bgcolor" );
			// Missing border, bordercolor, cellpadding and cellspacing attributes fall back to the
			// same defaults as the parameterless constructor.
			border 			= GetintegerAttribute ( node, "border", 1 );
			bordercolor     = GetcolorAttribute ( node, "bordercolor", Color.Black );
			cellpadding 	= GetintegerAttribute ( node, "cellpadding", -1 );
			cellspacing 	= GetintegerAttribute ( node, "cellspacing", -1 );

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
			RTE.Converters.LayoutSystem.Table res 				 = new RTE.Converters.LayoutSystem.Table();
			res.Parent 				 = container;
			res.Width    			 = width; 
			res.OwnStyle.Border.Width = border;
			res.OwnStyle.Border.Color = bordercolor;
			res.OwnStyle.CellPadding = cellpadding;
			res.OwnStyle.CellSpacing = cellspacing;
			if (bgcolor != Color.Empty) res.OwnStyle.FillColor = bgcolor;

			// A CSS width replaces the width attribute only when it is absolute; a percentage such
			// as 50% keeps the attribute value. Unit.Parse keeps only the number, so 200px gives
			// 200.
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

			// These run after the attribute-based fields, so anything they set on OwnStyle
			// replaces the values assigned above.
			SetItemStyle(res.OwnStyle, StyleNameValues); 	
			SetTableStyle(res.OwnStyle, StyleNameValues); 

				// Align is assigned after both style calls, so the align attribute always wins
				// over any alignment they set.
				res.OwnStyle.Align  	= align; 

			// Rows and row groups get the table itself as container, unlike inline elements, which
			// pass their outer container through.
			foreach( HtmlElement htmlItem in ChildNodes )
				res.Add( htmlItem.CreateDocumentItem( res ) );

			return res;
		}

		/*
		 * Create a table attributes with their values for the element <table>
		 */
		public override System.Collections.Hashtable CreateAttributes()
		{
			System.Collections.Hashtable attributes = base.CreateAttributes();
			
			// Each attribute is written only when it differs from the constructor default.
			if( width != 0 )
				AddAttribute( attributes, "width", width.ToString() );

			if( summary != null )
				AddAttribute( attributes, "summary", summary.ToString() );
			
			if( align != RTE.Converters.LayoutSystem.Alignment.Left )
				AddAttribute( attributes, "align", ( align ).ToString() );
			
			if( bgcolor != Color.Empty )
				AddAttribute( attributes, "bgcolor", ( bgcolor ).ToString() );

			if( border != 1 )
				AddAttribute( attributes, "border", border.ToString() );
			
			if( bordercolor != Color.Black )
				AddAttribute( attributes, "bordercolor", ( bordercolor ).ToString() );
			
			if( cellpadding != -1 )
				AddAttribute( attributes, "cellpadding", cellpadding.ToString() );
			
			if( cellspacing != -1 )
				AddAttribute( attributes, "cellspacing", cellspacing.ToString() );

			return attributes;
		}
		#endregion Methods
	}
}
