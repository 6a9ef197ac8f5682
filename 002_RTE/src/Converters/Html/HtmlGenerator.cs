namespace RTE.Converters.Html
{
	using System;
	using System.IO;
	using System.Collections;
	using System.Drawing;
	using System.Drawing.Drawing2D;
	using System.Text;

	using RTE.Converters.CodeLib;
	using RTE.Converters.CodeLib.Graphics;
	using RTE.Converters.LayoutSystem;
	
	/*
	 * Generates Html document from LayoutSystem.Document structure.
	 */
	internal class HtmlGenerator 
	{
		#region Properties

		/*
		 *  Specifies the full path to the HTML file.
		 */
		private string HtmlFileLocation;
		#endregion Properties		

		#region Methods

		/*
		 * Create an HTML file based on the document structure LayoutSystem.Document.
		 */
		public static void GenerateHtml( Document document, string htmlfile )
		{
			HtmlGenerator  generator  = new HtmlGenerator();
			// Pictures are written under the page's own folder, so each img src resolves relative
			// to the HTML file.
			generator.HtmlFileLocation = Path.GetDirectoryName( htmlfile );
			Elem_html htmlDocument = generator.CreateHtmlElement( document );

			// The file is overwritten, not appended to, and Encoding.Default is the system ANSI
			// code page, so characters outside it are lost.
			using( StreamWriter sw =  new StreamWriter( htmlfile, false , System.Text.Encoding.Default ) )
			{
				htmlDocument.Output( sw );
			}
		}
		/*
		 * Create an HTML file based on the document structure LayoutSystem.Document.
		 */
		public static void GenerateHtml( Document document, TextWriter writer, string folder )
		{
			HtmlGenerator  generator  = new HtmlGenerator();
			// A null folder means pictures are referenced in img tags but not written.
			generator.HtmlFileLocation = folder;
			Elem_html htmlDocument = generator.CreateHtmlElement( document );

			htmlDocument.Output( writer );
		}
		#endregion Methods

		#region Private methods

		/*
		* Creates document <html>.
		*/
		private Elem_html CreateHtmlElement(Document document )
		{
			Elem_html html = new Elem_html();

			Elem_head head = new Elem_head();
			Elem_title title = new Elem_title();
			// The page title comes from Document.Title and is the only child of head.
			title.Add( new PCDATA( document.Title ) );
			head.Add( title );
			html.Add( head );

			Elem_body body = new Elem_body();
			// Only the top-level items of Document.Root are visited. Items of unrecognised types
			// come back null and are skipped.
			foreach( DocumentItem headerItem in document.Root.Items )
			{
				HtmlElement tmp = CreateHtmlElement( headerItem );
				if( tmp != null )
				{
					body.Add( tmp );
				}
			}
			html.Add( body );
			return html;
		}

		/*
		* Based on the type of input item or creates an item similar to <HTML>
		* or an empty tag <HTML>.
		*/
		private HtmlElement CreateHtmlElement( DocumentItem docItem )
		{
			// Box is tested last, so if any earlier type derives from it, it still reaches its own
			// overload.
			if( docItem is Paragraph )
				return CreateHtmlElement(  docItem as Paragraph );
			else if( docItem is List )
				return CreateHtmlElement( docItem as List );
			else if( docItem is Table )
				return CreateHtmlElement( docItem as Table );
			else if( docItem is Picture )
				return CreateHtmlElement(  docItem as Picture );
			else if( docItem is Box )
				return CreateHtmlElement(  docItem as Box );
			else 
				return null;
		}

		/*
		* Creates a divided list layout and stylish through <div class = "style =">.
		*/
		private HtmlElement CreateHtmlElement(Box box )
		{
			Elem_div div = new Elem_div();
			div.style = CreateCssStyle( box.Style );

			foreach( DocumentItem cellItem in box.Items )
			{
				HtmlElement tmp = CreateHtmlElement( cellItem );
				if( tmp != null )
					div.Add( tmp );
			}
			return div;
		} 

		/*
		* Create layout and stylish through <p class = "style =">.
		*/
		private HtmlElement CreateHtmlElement( Paragraph paragraph )
		{
			Elem_p p	= new Elem_p();
			// Alignment goes into the align attribute, because the paragraph CSS holds only
			// margins.
			p.align		= paragraph.Style.Align;
			p.style = CreateCssStyle( paragraph.Style );

			
			// Only PlainText, RichText, LineBreak and Picture produce output; other paragraph
			// items are dropped. PlainText is written as bare text, without a span.
			foreach( ParagraphItem paragraphItem in paragraph.Items )
			{
				if( paragraphItem is PlainText )
					p.Add( new PCDATA( ( paragraphItem as PlainText ).Chars ) );
				else if( paragraphItem is RichText )
					p.Add( CreateHtmlElement( paragraphItem as RichText ) );
				else if( paragraphItem is LineBreak )
					p.Add( new Elem_br() );
				else if( paragraphItem is Picture )
					p.Add( CreateHtmlElement( paragraphItem as Picture ) );
				
			}

			return p;
		} 

		/*
		* Creates a formatted text fragment through <span style = "">.
		*/
		private static HtmlElement CreateHtmlElement( RichText richText )
		{
			Elem_span span = new Elem_span();
			// The style is null when ItemStyle holds only default values.
			span.style = CreateCssStyle( richText.ItemStyle );
			span.Add( new PCDATA( richText.Chars ) );

			return span;
		}

		/*
		* Creates an image through <img> and saves the picture beside the HTML file.
		*/
		private HtmlElement CreateHtmlElement( Picture picture )
		{
			Elem_img img = new Elem_img();
			img.width = picture.Width;
			img.height = picture.Height;
			// src is the picture's own Path, and the file is written to the same relative location
			// under HtmlFileLocation. For example, pics\a.png lands in a pics folder beside the
			// page.
			img.src = picture.Path;

			if( HtmlFileLocation != null )
				SaveImageToFile( picture.Data, Path.Combine( HtmlFileLocation, picture.Path ) );

			return img;
		}

		/*
		 * Creates a list of layout through <ol>.
		 */
		private static HtmlElement CreateHtmlElement( List list )
		{
			Elem_ol result = new Elem_ol();	

			return result;
		}

		/*
		* Creates a table layout and stylish through <table class = "style =">.
		*/
		private static HtmlElement CreateHtmlElement( Table table )
		{
			Elem_table result = new Elem_table();	

            return result;
		}


		/*
		 * Create attribute value of the <paragraph> style into the style attribute value of the HTML element,
		* creating Cascading Style Sheets the specified values.
		*/
		private static string CreateCssStyle( ParagraphStyle style )
		{
			ArrayList styleNameValues = new ArrayList();

			SetMarginStyles( style.Margin, styleNameValues ); 

			string result = StringHelper.ContactWithDelim( styleNameValues, ";");
			// An empty list yields null instead of an empty string, so callers can leave the style
			// attribute out.
			if( result == string.Empty )
				return null;
			else
				return result;
		}


		/*
		 * Create attribute value of the <box> style into the style attribute value of the HTML element,
		 * creating Cascading Style Sheets the specified values.
		 */
		private static string CreateCssStyle( BoxStyle style )
		{
			ArrayList styleNameValues = new ArrayList();
			
			SetMarginStyles( style.Margin, styleNameValues ); 
			SetPaddingStyles( style.Padding, styleNameValues ); 
			
			// The Alignment name is written as is; for example, Center becomes text-align:Center.
			if( style.Align != RTE.Converters.LayoutSystem.Alignment.Left )
				styleNameValues.Add("text-align:"+ style.Align);
            
				if( style.PageBreakBefore)
					styleNameValues.Add("page-break-before:always");

				if( style.PageBreakAfter)
					styleNameValues.Add("page-break-after:always");

			string result = StringHelper.ContactWithDelim( styleNameValues, ";");
			if( result == string.Empty )
				return null;
			else
				return result;
		}


		/*
		 * Create attribute value of the <mstyle> style into the style attribute value of the HTML element,
		 * creating Cascading Style Sheets the specified values.
		 */
		private static string CreateCssStyle( ItemStyle style )
		{
			ArrayList styleNameValues = new ArrayList();

			if( style.FontFamily != null && style.FontFamily.Trim() != "" )
				styleNameValues.Add("font-family:"+ style.FontFamily);

			// Default values produce no declarations: font size 12, black text, transparent fill
			// and no font flags. Numbers are written without a unit, e.g. font-size:14.
			if( style.FontSize != 12.0 )
				styleNameValues.Add( "font-size:"+ style.FontSize);
						
			// ColorTranslator.ToHtml gives a colour name for known colours and #RRGGBB otherwise.
			if( !ColorComparer.ColorEqual( style.FontColor, Color.Black ) )
				styleNameValues.Add( "color:" + ColorTranslator.ToHtml( style.FontColor ) );

			if( !ColorComparer.ColorEqual( style.FillColor, Color.Transparent ) )
				styleNameValues.Add( "background-color:" + ColorTranslator.ToHtml( style.FillColor ) );

			// Each flag is tested on its own, so bold italic underline text gives three
			// declarations.
			if( ( style.FontStyle & FontStyle.Bold ) == FontStyle.Bold )
				styleNameValues.Add( "font-weight:bold" );

			if( ( style.FontStyle & FontStyle.Italic ) == FontStyle.Italic )
				styleNameValues.Add( "font-style:italic" );

			if( ( style.FontStyle & FontStyle.Underline ) == FontStyle.Underline )
				styleNameValues.Add( "text-decoration:underline" );

			string result = StringHelper.ContactWithDelim( styleNameValues, ";");
			if( result == string.Empty )
				return null;
			else
				return result;
		}


		/*
		 * Sets attribute style as margin
		 */
		private static void SetMarginStyles(Margin margin, ArrayList styleNameValues)
		{
			// Zero sides are skipped. Other sides are written as bare numbers; for example, Left
			// 10 gives margin-left:10.
			if( margin.Left != 0.0 )
				styleNameValues.Add( "margin-left:" + margin.Left );

			if( margin.Right != 0.0 )
				styleNameValues.Add( "margin-right:" + margin.Right );

			if( margin.Top != 0.0 )
				styleNameValues.Add( "margin-top:" + margin.Top );

			if( margin.Bottom != 0.0 )
				styleNameValues.Add( "margin-bottom:" + margin.Bottom );
		}


		/*
		 * Sets attribute style as padding
		 */
		private static void SetPaddingStyles(Padding padding, ArrayList styleNameValues)
		{
			// Zero sides are skipped, as for margins.
			if( padding.Left != 0 )
				styleNameValues.Add( "padding-left:" + padding.Left );
			
			if( padding.Right != 0 )
				styleNameValues.Add( "padding-right:" + padding.Right );
			
			if( padding.Top != 0 )
				styleNameValues.Add( "padding-top:" + padding.Top );
			
			if( padding.Bottom != 0 )
				styleNameValues.Add( "padding-bottom:" + padding.Bottom );
		}

		/// <summary>
		/// The target folder is created first, so a picture Path with subfolders can still be
		/// saved.
		/// </summary>
		private static void SaveImageToFile( System.Drawing.Image image, string file )
		{
			string path = Path.GetDirectoryName( file );
			if( path != null && path.Length > 0 && !Directory.Exists( path ) )
			{
				Directory.CreateDirectory( path );
			}
			image.Save( file );
		}
		#endregion Private methods

	}
}
