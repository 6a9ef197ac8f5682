using System;
using RTE.Converters;

namespace RTE.Converters.Pdf
{
	internal class WaterMark
	{
		public FormXObject Content;
		public OptionalContentGroup OCG;
		public PdfContentStream ContentStream;
		
		public WaterMark(FormXObject content)
		{
			Content=content;
			// A new group is named "Watermark" and given usage so View and Print can set its
			// states.
			OCG=new OptionalContentGroup();
			OCG.Name="Watermark";
			OCG.Usage=new OptionalContentUsage();

			// Linking the group to the form XObject lets viewers show or hide it by the group's
			// state.
			Content.OptionalContent=OCG; //set visibility of formXobject
		}
		public WaterMark(FormXObject content, OptionalContentGroup ocg)
		{
			Content=content;
			OCG=ocg;
			Content.OptionalContent=OCG; //set visibility of formXobject
		}
		
		private void CreateContentStream(PdfDocument pdfdoc)
		{
			//set OCG dictionary
			pdfdoc.AddPdfObject(OCG);//create new object reference
			
			//set OCProperties OCG
			OptionalContentProperties ocproperties=pdfdoc.Catalog.OCProperties;

			// The group is registered once per document, so watermarking several pages with one
			// instance adds no duplicate entries.
			if(!ocproperties.OCGs.Items.Contains(OCG)){
				ocproperties.OCGs.Add(OCG);
				// The group starts ON by default, and its usage entries control view and print
				// automatically.
				ocproperties.DefaultConfig.ON.Add(OCG);
				
				UsageApplication UsageView=new UsageApplication();
				UsageView.Event=UsageEvent.View;
				UsageView.OCGs.Add(OCG);
				UsageView.Category.Add(new PdfName("View"));

				UsageApplication UsagePrint=new UsageApplication();
				UsagePrint.Event=UsageEvent.Print;
				UsagePrint.OCGs.Add(OCG);
				UsagePrint.Category.Add(new PdfName("Print"));

				PdfArray UsageArray=ocproperties.DefaultConfig.Usages;
				UsageArray.Add(UsageView);
				UsageArray.Add(UsagePrint);
			}
			pdfdoc.AddPdfObject(ocproperties);
			
			//add FormXobject to document 
			pdfdoc.AddXObject(Content);

			//create watermark content stream
			ContentStream=new PdfContentStream();
			// The save/restore around painting keeps the watermark's graphics state from leaking
			// into page content.
			ContentStream.GraphicsState.Push();
			ContentStream.PaintXObject(Content);
			ContentStream.GraphicsState.Pop();
			pdfdoc.AddPdfObject(ContentStream);		
		}
		
		public void AddToPage(PdfPage page, bool onTop)
		{
			//create objects
			CreateContentStream(page.Document);
			//add formxobject to page resources
			page.Resources.AddXObject(Content);
			
			//add content array to page
			if(page.Content!=null) {
				// The existing single content stream is moved into the Contents array so it and
				// the watermark both render.
				PdfContentStream pageContent=page.Content;// because of duplicate elements
				page.Contents.Add(pageContent);// the clone of pagecontent is created - unable to use clone of this element 
			}
			if(onTop) {
				page.Contents.Add(ContentStream);
			} 
			else {
				// Inserting first draws the watermark beneath the page content; adding last draws
				// it on top.
				page.Contents.Items.Insert(0, ContentStream);
			}
		}
		
		public bool View {
			set {
				if(value) {
					OCG.Usage.View=ViewState.ON;
				}
				else {
					OCG.Usage.View=ViewState.OFF;
				}
			}
		}
		
		public bool Print {
			set {
				if(value) {
					OCG.Usage.Print=PrintState.ON;
				}
				else {
					OCG.Usage.Print=PrintState.OFF;
				}
			}
		}

	}
}
