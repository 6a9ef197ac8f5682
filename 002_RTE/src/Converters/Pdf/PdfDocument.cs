using System;
using System.Collections;
using System.Drawing;
using System.IO;
using System.Text;
using RTE.Converters.CodeLib;

namespace RTE.Converters.Pdf
{
	/// <summary>
	/// Pdf Document object
	/// </summary>
	public class PdfDocument
	{
		#region Publics
		/// <summary>
		/// document catalog
		/// </summary>
		public PdfCatalog Catalog;
		/// <summary>
		/// pagetree
		/// </summary>
		public PdfPageTree PageTree;
		/// <summary>
		/// xref table
		/// </summary>
		public PdfXref Xref;
		/// <summary>
		/// trailer
		/// </summary>
		public PdfTrailer Trailer;
		/// <summary>
		/// whether compress the stream of page content
		/// </summary>
		public bool CompressStream = true;
		public PdfSecurityOptions SecurityOptions = new PdfSecurityOptions();
		/// <summary>
		/// next object number for register pdf object
		/// </summary>
		internal uint _nextid = 0;
		#endregion
		/// <summary>
		/// all of pdf objects
		/// </summary>
		public Hashtable PdfObjects;
		private string version;
		/// <summary>
		/// constructor
		/// </summary>
		public PdfDocument()
		{
			Version = "1.5";
			Catalog = new PdfCatalog();
			PageTree = new PdfPageTree();
			Xref = new PdfXref();
			Trailer = new PdfTrailer();
			
			Catalog.Pages = PageTree;
			Trailer.Root = Catalog;
			Trailer.FileID = FileIdentifier.Create();
			
			PdfObjects = new Hashtable();

			// Registration order fixes the numbers: the catalog gets 1 and the page tree gets 2.
			AddPdfObject(Catalog);
			AddPdfObject(PageTree);
		}
		/// <summary>
		/// the pdf version
		/// </summary>
		public string Version
		{
			get { return version; }
			set { version = value; }
		}
		/// <summary>
		/// document info object
		/// </summary>
		public PdfDocumentInfo DocumentInfo
		{
			get
			{
				// Reading this property creates and registers an info object on first use, so it
				// will then appear in the output.
				PdfDocumentInfo info = Trailer.DocumentInfo;
				if(info == null)
				{
					info = new PdfDocumentInfo();
					AddPdfObject(info);
					Trailer.DocumentInfo = info;
				}

				return info;
			}
			set
			{
				// Objects that are already indirect are not renumbered. Setting null removes the
				// trailer's info reference, but any object already registered still stays in
				// PdfObjects.
				if(value != null && !value.IsIndirect)
				{
					AddPdfObject(value);
				}
				Trailer.DocumentInfo = value;
			}
		}
		/// <summary>
		/// document outlines
		/// </summary>
		public PdfOutline Outlines
		{
			get
			{
				// Like DocumentInfo, the first read creates and registers an empty outline root.
				PdfOutline root = Catalog.Outlines;
				if(root == null)
				{
					root = new PdfOutline();
					AddPdfObject(root);
					Catalog.Outlines = root;
					
				}

				return root;
			}
			set
			{
				if(value != null && !value.IsIndirect)
				{
					AddPdfObject(value);
				}
				Catalog.Outlines = value;
			}
		}
		/// <summary>
		/// represents a number tree to all pages in document
		/// </summary>
		public PdfPageLabels PageLabels
		{
			get
			{
				PdfPageLabels pl = Catalog.PageLabels;
				if(pl == null)
				{
					pl = new PdfPageLabels();

					AddPdfObject(pl);
					Catalog.PageLabels = pl;
				}

				return pl;
			}
			set
			{
				if(value != null && !value.IsIndirect)
				{
					AddPdfObject(value);
				}
				Catalog.PageLabels = value;				
			}
		}
		/// <summary>
		/// page number of this document
		/// </summary>
		public int PageCount
		{
			get { return PageTree.PageCount; }
		}
		/// <summary>
		/// Document page size
		/// </summary>
		public PaperSize PageSize
		{
			get
			{
				PdfRectangle rect = PageTree.MediaBox;
				if(rect == null)
				{
					// Without a MediaBox on the tree, the size is taken from the first page.
					PdfPage page = GetPage(1);
					rect = page.MediaBox;
				}

				return new PaperSize(rect.Width, rect.Height);
			}
			set
			{
				PageTree.MediaBox = new PdfRectangle(value);
			}
		}

		/// <summary>
		/// Number object identifier
		/// </summary>
		public uint NextObjectNumber
		{
			get
			{
				// Reading this property uses up a number: it increments first and returns the new
				// value. A getter call made only to inspect it leaves a gap that Save writes as a
				// free entry.
				_nextid ++;
				return _nextid;
			}
			set
			{
				_nextid = value;
			}
		}

		/// <summary>
		/// Register pdf object
		/// </summary>
		/// <param name="pdfobj"></param>
		public void AddPdfObject(PdfObject pdfobj)
		{
			// Registration is idempotent: an object already registered keeps its number.
			if(!Contains(pdfobj))
			{
				pdfobj.ID = NextObjectNumber;
				pdfobj.Document = this;
				pdfobj.IsIndirect = true;
				PdfObjects.Add(pdfobj.Identifier, pdfobj);
			}
		}
		/// <summary>
		/// Whether a pdfobject already be registered.
		/// The registered object are added to pdf document structure.
		/// </summary>
		/// <param name="pdfobj"></param>
		/// <returns></returns>
		public bool Contains(PdfObject pdfobj)
		{
			// The entry must also be the same instance. A different object that happens to share
			// the identifier counts as unregistered and gets a fresh number.
			return (PdfObjects.ContainsKey(pdfobj.Identifier) && PdfObjects[pdfobj.Identifier] == pdfobj);
		}

		/// <summary>
		/// Output pdf document to stream
		/// </summary>
		/// <param name="stream"></param>
		public void Output(System.IO.Stream stream)
		{
            if (CompressStream)
                PdfCompresser.Compress(this);
            else
                PdfCompresser.DeCompress(this);

            if (SecurityOptions != null && SecurityOptions.NeedEncryption)
                GeneralEncryption.EncryptDocument(this, SecurityOptions);

			PdfWriter writer = new PdfWriter(stream);
			Save(writer);
		}
		/// <summary>
		/// Save as a pdf file
		/// </summary>
		/// <param name="writer"></param>
		public void Save(PdfWriter writer)
		{
			writer.WriteHeader(Version);
			Xref.Initialize();

			// Every number from 1 to the last one handed out gets an xref entry, so entry
			// positions match object numbers. Numbers left empty by RemovePage get a free entry.
			for(uint id = 1; id <= _nextid; id++)
			{
				PdfObject pdfobj = null;
				
                // Only objects whose Identifier is "<ID> 0" are written, because the lookup key is
                // rebuilt from the loop number with generation 0.
                if (PdfObjects.ContainsKey(id.ToString() + " 0")) pdfobj = (PdfObject)PdfObjects[id.ToString() + " 0"];

				if(pdfobj != null)
				{
					// The offset is taken before the object head is written, so the xref entry
					// points at the start of "n 0 obj".
					Xref.AddXrefEntry(writer.GetOffset());
					pdfobj.OutputHead(writer);
					pdfobj.Output(writer);
					pdfobj.OutputTail(writer);
				}
				else
				{
					Xref.AddXrefFreeEntry(writer.GetOffset());
				}
			}
	
			// The xref position must be captured before the table is written, and the trailer is
			// updated only after it, so the trailer can refer to both.
			Xref.Offset = writer.GetOffset();
			Xref.Output(writer);

			Trailer.Update(Xref);
			Trailer.Output(writer);
		}
		/// <summary>
		/// save pdf document to filesystem
		/// </summary>
		/// <param name="file"></param>
		public void Save(string file)
		{
			// FileMode.Create overwrites an existing file.
			using(Stream stream = File.Open(file, FileMode.Create))
			{
				Output(stream);
			}
		}

		/// <summary>
		/// Get pdf page
		/// </summary>
		/// <param name="pageNum">the number of page, start from 1</param>
		/// <returns></returns>
		public PdfPage GetPage(int pageNum)
		{
			return FindPage(PageTree, 0, pageNum);
		}
		/// <summary>
		/// Find the page number after pdf document created
		/// </summary>
		/// <param name="objectID"></param>
		/// <returns></returns>
		public int GetPageNum(string objectID)
		{
			int pageNum = 0;
			foreach(PdfPage page in GetPages())
			{
				pageNum ++;
				if(page.Identifier == objectID)
				{
					return pageNum;
				}
			}

			// Page numbers are 1-based, and -1 means no page has this identifier.
			return -1;
		}
		
		private static PdfPage FindPage(PdfPageTree pageTree, int startNum, int pageNum)
		{
			int nowPageNum = startNum;

			foreach(PdfPageBase tmp in pageTree.Kids.Items)
			{
				if(tmp is PdfPage)
				{
					nowPageNum ++;
					if(nowPageNum == pageNum)
					{
						return tmp as PdfPage;
					}
				}
				else if(tmp is PdfPageTree)
				{
					PdfPageTree ptree = tmp as PdfPageTree;
					int pageCount = ptree.CountEntry.Value;
					// The /Count of a subtree is trusted, so whole subtrees can be skipped. A
					// stale count sends the search to the wrong branch.
					if(pageNum <= nowPageNum + pageCount)
					{
						return FindPage(ptree, nowPageNum, pageNum);
					}
					else
					{
						nowPageNum += pageCount;
					}
				}
			}

			// Reached when pageNum is below 1 or above the number of pages.
			return null;
		}

		/// <summary>
		/// Get all pages of pdf document
		/// </summary>
		/// <returns>array list which content all pages</returns>
		public IEnumerable GetPages()
		{
			return GetPages(PageTree);
		}

		private static ArrayList GetPages(PdfPageTree pageTree)
		{
			ArrayList al = new ArrayList();
			foreach(object tmp in pageTree.Kids.Items)
			{
				PdfPageBase tnode = (PdfPageBase)tmp;
                if (tnode is PdfPage)
                {
                    al.Add(tnode as PdfPage);
                }
                else if (tnode is PdfPageTree)
                {
                    al.AddRange(GetPages(tnode as PdfPageTree));
                }
			}

			return al;
		}
		
		/// <summary>
		/// 打乱id的顺序后重新编号，保证编码中id的连续性
		/// </summary>
		public void ReNumberingObjects()
		{
			// The new numbering follows Hashtable enumeration order, not the old numbers, so
			// objects may swap numbers. Resource keys built from the old ID ("f"/"x"/"g" + ID) are
			// not updated.
			ArrayList al = new ArrayList();
			foreach(DictionaryEntry de in PdfObjects)
			{
				al.Add(de.Value);
			}
			PdfObjects.Clear();

			uint id = 0;
			foreach(object tmp in al)
			{
				PdfObject pdfobj = (PdfObject)tmp;
				
				id ++;
				pdfobj.ID = id;
				PdfObjects[pdfobj.Identifier] = pdfobj;
			}

			// This makes the next object registered get id + 1. For example, with 5 objects left,
			// they become 1..5 and the next one gets 6.
			NextObjectNumber = id;
		}
		/// <summary>
		/// Add a water mark to all pages of document
		/// </summary>
		/// <param name="text"></param>
		/// <param name="encoding"></param>
		/// <param name="font"></param>
		/// <param name="fontsize"></param>
		/// <param name="color"></param>
		/// <param name="stroke">whether use stroke mode to display</param>
		/// <param name="xpos"></param>
		/// <param name="ypos"></param>
		/// <param name="rotation"></param>
		/// <param name="opacity"></param>
		/// <param name="view"></param>
		/// <param name="print"></param>
		public void AddWaterMark(
			string text, Encoding encoding, PdfFont font, int fontsize, Color color,
			bool stroke, double xpos, double ypos, double rotation, double opacity,
			bool view, bool print)
		{
			if(PageCount > 0)
			{
				// A single watermark form is built from page 1 and shared. Each page gets its own
				// WaterMark wrapper around it.
				PdfPage page = GetPage(1);
				FormXObject markForm = page.CreateWatermark(
					text, encoding, font, fontsize, color, stroke, xpos, ypos, rotation, opacity);

				foreach(PdfPage tmp in GetPages())
				{
					WaterMark mark = new WaterMark(markForm);
					mark.View = view;
					mark.Print = print;
					mark.AddToPage(tmp, false);
				}
			}
		}
		/// <summary>
		/// display name is not necessarily the same as file path
		/// </summary>
		/// <param name="name"></param>
		/// <param name="filepath"></param>
		public void EmbedFile(string name, string filepath)
		{
			FileStream backStream = new FileStream(filepath, FileMode.Open, FileAccess.Read);
			BinaryReader br = new BinaryReader(backStream);
		
			FileInfo finfo = new FileInfo(filepath);
			long fileSize = finfo.Length;
			byte[] filedata = br.ReadBytes((int)fileSize);

			br.Close();
			backStream.Close();

			EmbeddedFileParameter efParam = new EmbeddedFileParameter();
			
			efParam.CreationDate = File.GetCreationTime(filepath);
			efParam.ModDate = File.GetLastWriteTime(filepath);
			efParam.Size = filedata.Length;
			efParam.CheckSum = new PdfHexString(MD5.MD5Array(filedata));
			
			EmbededFileStream ef = new EmbededFileStream();
			ef.Subtype = "application#2Fpdf";
			
			ef.Writer.Write(filedata);
			ef.Params = efParam;
			
			AddPdfObject(ef);
			
			PdfDictionary efDict = new PdfDictionary();
			efDict["F"] = ef;
			
			FileSpecification fs = new FileSpecification();
			// Only the file name is stored, not the directory. The name shown to the reader is the
			// name argument.
			fs.FilePath = System.IO.Path.GetFileName(filepath);
			fs.EmbeddedFile = efDict;
			
			AddPdfObject(fs);
			
			PdfArray arr = new PdfArray();
			
			arr.Add(new PdfString(name));
			arr.Add(fs);

			PdfDictionary namesDict = new PdfDictionary();
			PdfDictionary embeddedFilesDict = new PdfDictionary();
			embeddedFilesDict["Names"] = arr;
			namesDict["EmbeddedFiles"] = embeddedFilesDict;
			AddPdfObject(namesDict);
			AddPdfObject(embeddedFilesDict);

			// Each call builds a new names dictionary and replaces Catalog.Names.
			Catalog.Names = namesDict;
		}
		/// <summary>
		/// Create a instnace of pdf document
		/// </summary>
		/// <param name="paperSize"></param>
		public PdfDocument(PaperSize paperSize) : this()
		{
			// page size
			this.PageSize = paperSize;
			
			// page resource content
			this.PageTree.Resources = new PdfResource();
			AddPdfObject(PageTree.Resources);
			
			// info
			DocumentInfo.Producer = "RTE.Converters.Pdf";
			DocumentInfo.CreationDate = DateTime.Now;
		}
		/// <summary>
		/// Create new page
		/// </summary>
		/// <returns></returns>
		public PdfPage NewPage()
		{
			PdfPage page = new PdfPage();
			PageTree.AddPage(page);
			AddPdfObject(page);

			PdfContentStream stream = new PdfContentStream();
			// Every page gets its own registered content stream.
			AddPdfObject(stream);
			page.Content = stream;

			return page;
		}
		/// <summary>
		/// remove a pdf page
		/// </summary>
		/// <param name="pageNum"></param>
		public void RemovePage(int pageNum)
		{
			PdfPage page = GetPage(pageNum);
            if (page == null) return;

			RemoveFromTree(PageTree, page);
			// Removing the page and its content leaves holes in the numbering, which Save writes
			// as free entries.
			PdfObjects.Remove(page.Identifier);
			PdfObjects.Remove(page.Content.Identifier);
		}

		private static bool RemoveFromTree(PdfPageTree pageTree, PdfPage page)
		{
			if(pageTree.Kids.Items.Contains(page))
			{
				pageTree.Kids.Items.Remove(page);
				return true;
			}
			foreach(object tmp in pageTree.Kids.Items)
			{
				if(tmp is PdfPageTree && RemoveFromTree(tmp as PdfPageTree, page))
				{
					return true;
				}
			}
			return false;
		}
		/// <summary>
		/// Add a font as resource to pdf document
		/// </summary>
		/// <param name="font"></param>
		public void AddFontResource(PdfFont font)
		{
			if(font is CompositeFont)
			{
				CompositeFont cfont = font as CompositeFont;
				
				AddPdfObject(cfont.DescendantFont.CIDSystemInfo);
				AddPdfObject(cfont.DescendantFont.FontDescriptor);
				AddPdfObject(cfont.DescendantFont);
			}
			
			AddPdfObject(font);

			// The key is derived from the ID, so the font must be registered first. Because IDs
			// are unique, the keys are unique too.
			string key = "f" + font.ID;
			font.ResourceKey = key;

			// 这里不一定就要加到resource里面去，它只是dict里的一个key而已，应该与direct_content里的东西一起输出出来
			PageTree.Resources.Font[key] = font;
		}
		/// <summary>
		/// Add a font to document without add it to resources
		/// 它只是dict里的一个key而已，应该与direct_content里的东西一起输出出来
		/// </summary>
		/// <param name="font"></param>
		public void AddFont(PdfFont font)
		{
			if(font is CompositeFont)
			{
				CompositeFont cfont = font as CompositeFont;
				
				AddPdfObject(cfont.DescendantFont.CIDSystemInfo);
				AddPdfObject(cfont.DescendantFont.FontDescriptor);
				AddPdfObject(cfont.DescendantFont);
			}
			
			AddPdfObject(font);

			string key = "f" + font.ID;
			font.ResourceKey = key;
		}
		/// <summary>
		/// Add xobject
		/// </summary>
		/// <param name="xobj"></param>
		/// <remarks>
		/// 应该调用这个方法而不是AddPdfObject
		/// 因为这里还设置了xobject的key
		/// </remarks>
		public void AddXObject(XObject xobj)
		{
			AddPdfObject(xobj);
			// The "x" prefix keeps XObject keys apart from font ("f") and graphics state ("g")
			// keys that share the same ID space.
			string key = "x" + xobj.ID;
			xobj.ResourceKey = key;
		}
		/// <summary>
		/// Add ExtGState
		/// </summary>
		/// <param name="extGState"></param>
		public void AddExtGraphicsState(ExtGraphicsState extGState)
		{
			AddPdfObject(extGState);
			string key = "g" + extGState.ID;
			extGState.ResourceKey = key;
		}
	}
}
