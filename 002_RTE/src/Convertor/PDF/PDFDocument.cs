/*
 * Builds the object list of a PDF document: the info and catalog dictionaries, the pages tree,
 * fonts with their descriptors and embedded font files, link annotations, images and an optional
 * form. Every object is appended to one shared ArrayList, and its ObjectIndex is then set to the
 * list's new Count, so an object's number is its 1-based position in that list and the order of
 * appends fixes the numbering. GetFontIndex is the entry for fonts: it selects a font into the
 * GDI32API singleton before AddTrueTypeFont, AddFontFile and the descriptor builders read widths,
 * metrics and font data from that selected font. Pages are held by the pages object; NextPage
 * moves its current page, and Finish stamps the document-wide size on every page and finishes each
 * one.
 */
using System;
using System.Collections;
using System.Drawing;

namespace RTE.Convertor.PDF
{
	public class PDFDocument
	{
		/// <summary>
		/// Written as the Creator, Author and Producer entries of the info dictionary.
		/// </summary>
		public const String Creator = "EvnoLixV6.0";

		/// <summary>
		/// Default page size is 596 by 842. It reaches the pages only in Finish, so a change
		/// through PageWidth or PageHeight at any point before Finish applies to all pages alike.
		/// </summary>
		private int pagewidth = 596;
		private int pageheight = 842;
		private Color bgcolor = Color.Empty;

		//varible define
		private PdfHeaer header = null;
		private PDFObject catalog = null;
		private PDFForm arcoform = null;
		private PDFPagesObject pages = null;
		/// <summary>
		/// Holds every top-level object in output order; each entry's ObjectIndex equals its
		/// position plus one.
		/// </summary>
		private ArrayList pdfObjectList = null;
		/// <summary>
		/// Font names including any style suffix, such as "Arial,Bold". AddFont and AddTrueTypeFont
		/// each add exactly one entry here and one to fontObjectList, so an index returned by
		/// GetFontIndex is valid in both lists.
		/// </summary>
		private ArrayList fontList = null;
		private ArrayList fontObjectList = null;
		private ArrayList imageObjectList = null;
		private ArrayList Annots = null;
		/// <summary>
		/// One embedded font file per base font name, so styled variants of the same face share a
		/// single FontFile2 stream.
		/// </summary>
		private ArrayList fontFileList = null;
		/// <summary>
		/// Set by CreateLinkURLObj and read by CreateLinkObj.
		/// </summary>
		private PDFObject lastLinkObject = null;
		private PDFAnchors anchors = null;
		/// <summary>
		/// Stays null until HasLinearized is set to true, and is never cleared after that.
		/// </summary>
		private PDFObject linearized = null;
		private FontStyle lastFontStyle;

		//varible define end
		public PDFDocument(string title)
		{
			pdfObjectList = new ArrayList();
			fontList = new ArrayList();
			fontObjectList = new ArrayList();
			header = new PdfHeaer();
			Annots = new ArrayList();
			imageObjectList = new ArrayList();
			fontFileList = new ArrayList();
			anchors = new PDFAnchors();
			lastFontStyle = new FontStyle();

			// The info dictionary is appended first and so becomes object 1; the catalog becomes
			// object 2.
			PDFObject infoObject = new PDFObject();
			infoObject.AddAttribute("ModDate", String.Format("({0})", PDFUtils.GetDateTime()));
			infoObject.AddAttribute("CreationDate", String.Format("({0})", PDFUtils.GetDateTime()));
			// title must not be null, or Equals throws. An empty title gets a fixed default; any
			// other title is wrapped in parentheses as a PDF string.
			if (title.Equals(String.Empty))
			{
				infoObject.AddAttribute("Title", "(Convert From Html)");
			}
			else
			{
				infoObject.AddAttribute("Title", String.Format("({0})", title));
			}
			String creator = String.Format("({0})", Creator);
			infoObject.AddAttribute("Creator", creator);
			infoObject.AddAttribute("Author", creator);
			infoObject.AddAttribute("Producer", creator);
			infoObject.AddAttribute("Company", "(LorriVex)");
			pdfObjectList.Add(infoObject);
			infoObject.ObjectIndex = pdfObjectList.Count;

			catalog = new PDFObject();
			catalog.AddAttribute("Type");
			catalog.AddAttribute("Catalog");
			pdfObjectList.Add(catalog);
			catalog.ObjectIndex = pdfObjectList.Count;

			// The pages object receives this document, and the catalog's Pages entry points to it.
			pages = new PDFPagesObject(this);
			catalog.AddAttribute("Pages", pages);

			// Makes sure a current page exists as soon as the document is constructed.
			NextPage();
		}
		/// <summary>
		/// Create a Base font 
		/// </summary>
		private int AddFont(String fontName)
		{
			// fontList.Add returns the 0-based index, so fontList.Count is index + 1 at this
			// point; that count is what PDFFont receives as its number.
			int index = fontList.Add(fontName);
			PDFFont font = new PDFFont(fontList.Count, "Type1", fontName);
			font.AddAttribute("Encoding");
			font.AddAttribute("WinAnsiEncoding");
			fontObjectList.Add(font);
			pdfObjectList.Add(font);
			font.ObjectIndex = pdfObjectList.Count;
			return index;
		}

		private long GetErrorCode(long error)
		{
			// Keeps the low 16 bits of a Windows error and sets fixed high bits; for example,
			// error 5 becomes 0x80070005.
			return (error & 0xffff) | 0x70000 | 0x80000000;
		}

		private int AddTrueTypeFont(String fontName, OUTLINETEXTMETRIC textmetric)
		{
			int index = fontList.Add(fontName);

			PDFFont font = null;

			// The character range reported for the font currently selected into the GDI helper;
			// FirstChar, LastChar and Widths are all built from it.
			byte first = textmetric.otmTextMetrics.tmFirstChar;
			byte last = textmetric.otmTextMetrics.tmLastChar;

			// The four CJK charsets 136, 134, 128 and 129 become Type0 fonts. All others get a
			// simple TrueType font with explicit widths.
			if (textmetric.otmTextMetrics.tmCharSet != 136 && textmetric.otmTextMetrics.tmCharSet != 134 && textmetric.otmTextMetrics.tmCharSet != 128 && textmetric.otmTextMetrics.tmCharSet != 129)
			{

				font = new PDFFont(fontList.Count, "TrueType", fontName);
				font.AddAttribute("FirstChar", first.ToString());
				font.AddAttribute("LastChar", last.ToString());

				// One entry per code from first to last inclusive; for example, 32 to 255 gives
				// 224 widths.
				ABC[] abc = new ABC[last - first + 1];
				GDI32API.Singleton.GetCharABCWidths(first, last, ref abc);
				String widthString = "";
				for (int i = 0; i < abc.Length; i++)
				{
					// Each width is the sum of the A, B and C spacings, cast to int and separated
					// by spaces, so the array order matches the codes starting at FirstChar.
					widthString += String.Format("{0} ", (int)(abc[i].abcA + abc[i].abcB + abc[i].abcC));
				}
				font.AddAttribute("Widths", String.Format("[{0}]", widthString));
			}
			else
			{
				font = new PDFFont(fontList.Count, "Type0", fontName);

			}

			// The charset decides the encoding. For charsets 0 and 2 it is a plain encoding name.
			// For the Greek-to-Arabic group, Russian and East European it is a dictionary whose
			// Differences array overrides single codes of the base encoding. For the four CJK
			// charsets it is a CMap name plus a descendant CIDFont.
			switch (textmetric.otmTextMetrics.tmCharSet)
			{
				case 0: //ANSI_CHARSET
				case 2: //SYMBOL_CHARSET
					font.AddAttribute("Encoding");
					font.AddAttribute("WinAnsiEncoding");
					break;
				case 161: //GREEK_CHARSET
				case 162: //TURKISH_CHARSET
				case 163: //VIETNAMESE_CHARSET
				case 177: //HEBREW_CHARSET
				case 178: //ARABIC_CHARSET
					PDFSubObject encodingObj_161 = new PDFSubObject();
					encodingObj_161.AddAttribute("Type");
					encodingObj_161.AddAttribute("Encoding");
					encodingObj_161.AddAttribute("BaseEncoding");
					encodingObj_161.AddAttribute("WinAnsiEncoding");
					// These five charsets share one short Differences list.
					String differences_161 = ("[128 /Euro 142 /Zcaron 158 /zcaron]");
					encodingObj_161.AddAttribute("Differences", differences_161);
					font.AddAttribute("Encoding", encodingObj_161);
					break;
				case 136: //CHINESEBIG5
					font.AddAttribute("Encoding");
					font.AddAttribute("ETenms-B5-H");
					// The descendant font and its descriptor are appended before this Type0 font,
					// so they get lower object numbers; the font refers to the descendant with an
					// indirect "n 0 R" reference.
					PDFObject fontDescriptorObject_136 = AddBIG5DescendantFonts(textmetric, fontName);
					font.AddAttribute("DescendantFonts", String.Format("[{0} 0 R]", fontDescriptorObject_136.ObjectIndex));
					break;
				case 134: //GB2312				
					font.AddAttribute("Encoding");
					font.AddAttribute("GB-EUC-H");
					PDFObject fontDescriptorObject_134 = AddGB2312DescendantFonts(textmetric, fontName);
					font.AddAttribute("DescendantFonts", String.Format("[{0} 0 R]", fontDescriptorObject_134.ObjectIndex));
					break;
				case 128: //SHIFTJIS
					font.AddAttribute("Encoding");
					font.AddAttribute("90msp-RKSJ-H");
					PDFObject fontDescriptorObject_128 = AddSHIFTJISDescendantFonts(textmetric, fontName);
					font.AddAttribute("DescendantFonts", String.Format("[{0} 0 R]", fontDescriptorObject_128.ObjectIndex));
					break;
				case    129://HANGUL				
					font.AddAttribute("Encoding");
					font.AddAttribute("KSCms-UHC-H");
					PDFObject fontDescriptorObject_129 = AddHANGEULDescendantFonts(textmetric, fontName);
					font.AddAttribute("DescendantFonts", String.Format("[{0} 0 R]", fontDescriptorObject_129.ObjectIndex));
					break;
				// Same structure as the group above, but with a much longer Differences list.
				case 204: //RUSSIAN_CHARSET
					PDFSubObject encodingObj204 = new PDFSubObject();
					encodingObj204.AddAttribute("Type");
					encodingObj204.AddAttribute("Encoding");
					encodingObj204.AddAttribute("BaseEncoding");
					encodingObj204.AddAttribute("WinAnsiEncoding");
					String differences204 = ("" +
						"[129 /afii10052 /quotesinglbase /afii10100 /quotedblbase /ellipsis /dagger /daggerdbl" +
						"/Euro/perthousand/afii10058/guilsinglleft/afii10059/afii10061/afii10060 /afii10145" +
						"/afii10099/quoteleft /quoteright/quotedblleft/quotedblright/bullet/endash/emdash/space/trademark" +
						"/afii10106/guilsinglright/afii10107/afii10109/afii10108/afii10193/space/afii10062 " +
						"/afii10110/afii10057/currency/afii10050/brokenbar/section/afii10023/copyright/afii10053" +
						"/guillemotleft/logicalnot/hyphen/registered/afii10056/degree/plusminus " +
						"/afii10055/afii10103/afii10098/mu/paragraph/periodcentered/afii10071/afii61352/afii10101/guillemotright" +
						"/afii10105/afii10054/afii10102/afii10104/afii10017/afii10018 " +
						"/afii10019/afii10020/afii10021/afii10022/afii10024/afii10025/afii10026/afii10027/afii10028/afii10029" +
						"/afii10030/afii10031/afii10032/afii10033/afii10034/afii10035 " +
						"/afii10036/afii10037/afii10038/afii10039/afii10040/afii10041/afii10042/afii10043/afii10044/afii10045" +
						"/afii10046/afii10047/afii10048/afii10049/afii10065/afii10066 " +
						"/afii10067/afii10068/afii10069/afii10070/afii10072/afii10073/afii10074/afii10075/afii10076/afii10077" +
						"/afii10078/afii10079/afii10080/afii10081/afii10082/afii10083 " +
						"/afii10084/afii10085/afii10086/afii10087/afii10088/afii10089/afii10090/afii10091/afii10092/afii10093" +
						"/afii10094/afii10095/afii10096/afii10097/space]");
					encodingObj204.AddAttribute("Differences", differences204);
					font.AddAttribute("Encoding", encodingObj204);
					break;
				case 238: //EASTEUROPE
					PDFSubObject encodingObj238 = new PDFSubObject();
					encodingObj238.AddAttribute("Type");
					encodingObj238.AddAttribute("Encoding");
					encodingObj238.AddAttribute("BaseEncoding");
					encodingObj238.AddAttribute("WinAnsiEncoding");
					String differences238 = ("" +
						"[128 /Euro 140 /Sacute /Tcaron /Zcaron /Zacute  156 /sacute /tcaron /zcaron /zacute 161 /caron /breve /Lslash " +
						" 165 /Aogonek 170 /Scedilla 175 /Zdotaccent 178 /ogonek /lslash  185 /aogonek /scedilla 188 /Lcaron" +
						" /hungarumlaut /lcaron /zdotaccent /Racute  195 /Abreve 197 /Lacute /Cacute 200 /Ccaron 202 /Eogonek" +
						" 204 /Ecaron 207 /Dcaron /Dslash  209 /Nacute /Ncaron /Oacute 213 /Ohungarumlaut 216 /Rcaron /Uring" +
						" 219 /Uhungarumlaut  222 /Tcedilla 224 /racute 227 /abreve 229 /lacute /cacute /ccedilla /ccaron " +
						" 234 /eogonek 236 /ecaron 239 /dcaron /dmacron /nacute /ncaron 245 /ohungarumlaut  248 /rcaron" +
						" /uring 251 /uhungarumlaut 254 /tcedilla /dotaccent]");

					encodingObj238.AddAttribute("Differences", differences238);
					font.AddAttribute("Encoding", encodingObj238);
					break;
				// Charsets not listed get no Encoding entry at all.
				default:
					break;
			}
			// Only non-CJK fonts get a descriptor here. Flag 0x20 is the only flag value that
			// makes AddFontDescription embed the font file.
			if (textmetric.otmTextMetrics.tmCharSet != 136 && textmetric.otmTextMetrics.tmCharSet != 134 && textmetric.otmTextMetrics.tmCharSet != 128 && textmetric.otmTextMetrics.tmCharSet != 129)
			{
				PDFObject fontDescriptorObject = AddFontDescription(fontName, textmetric, 0x20, "TrueType");
				font.AddDescription(fontDescriptorObject);
			}

			// The font object itself is appended last, after its descriptor and font file or after
			// its descendant font.
			fontObjectList.Add(font);
			pdfObjectList.Add(font);
			font.ObjectIndex = pdfObjectList.Count;

			return index;
		}
		/// <summary>
		/// Builds the CIDFontType2 descendant for charset 136 with a CNS1 CIDSystemInfo, then
		/// appends it to the object list and returns it so the caller can reference its number.
		/// </summary>
		private PDFObject AddBIG5DescendantFonts(OUTLINETEXTMETRIC textmetric, String fontName)
		{
			PDFObject obj = new PDFObject();
			obj.AddAttribute("Type");
			obj.AddAttribute("Font");
			obj.AddAttribute("Subtype");
			obj.AddAttribute("CIDFontType2");
			obj.AddAttribute("BaseFont");
			obj.AddAttribute(PDFFont.EncodeFontName(fontName));
			obj.AddAttribute("WinCharSet", "136");
			obj.AddAttribute("Font");
			obj.AddAttribute("Font");
			obj.AddAttribute("Font");
			obj.AddAttribute("Font");

			PDFSubObject cidSystemInfo = new PDFSubObject();
			cidSystemInfo.AddAttribute("Registry(Adobe)");
			cidSystemInfo.AddAttribute("Ordering(CNS1)");
			cidSystemInfo.AddAttribute("Supplement", "0");
			obj.AddAttribute("CIDSystemInfo", cidSystemInfo);

			obj.AddAttribute("DW", "1000");

			// CIDs 1 through 95 get width 500; every other CID falls back to the DW width of 1000.
			obj.AddAttribute("W", "[1 95 500]");
			// Flag 7 is not 0x20, so this descriptor embeds no font file.
			PDFObject fontDescriptor = AddFontDescription(fontName, textmetric, 7, "Type0");
			fontDescriptor.AddAttribute("Style", "<< /Panose <010502020300000000000000> >>");

			obj.AddAttribute("FontDescriptor", fontDescriptor);

			// Appended after its descriptor, which AddFontDescription has already added to the
			// list.
			pdfObjectList.Add(obj);
			obj.ObjectIndex = pdfObjectList.Count;
			return obj;
		}

		/// <summary>
		/// Same layout as the charset 136 builder, but with a GB1 CIDSystemInfo and a W array that
		/// mixes ranges with per-CID width arrays.
		/// </summary>
		private PDFObject AddGB2312DescendantFonts(OUTLINETEXTMETRIC textmetric, String fontName)
		{
			PDFObject obj = new PDFObject();
			obj.AddAttribute("Type");
			obj.AddAttribute("Font");
			obj.AddAttribute("Subtype");
			obj.AddAttribute("CIDFontType2");
			obj.AddAttribute("BaseFont");
			obj.AddAttribute(PDFFont.EncodeFontName(fontName));
			obj.AddAttribute("WinCharSet", "134");

			PDFSubObject cidSystemInfo = new PDFSubObject();
			cidSystemInfo.AddAttribute("Registry(Adobe)");
			cidSystemInfo.AddAttribute("Ordering(GB1)");
			cidSystemInfo.AddAttribute("Supplement", "2");
			obj.AddAttribute("CIDSystemInfo", cidSystemInfo);

			obj.AddAttribute("DW", "1000");

			obj.AddAttribute("W", "[ 1 95 500 814 939 500 7712 [ 500 ] 7716 [ 500 ] ]");
			PDFObject fontDescriptor = AddFontDescription(fontName, textmetric, 0x06, "Type0");
			fontDescriptor.AddAttribute("Style", "<< /Panose <010502020400000000000000> >>");

			obj.AddAttribute("FontDescriptor", fontDescriptor);

			pdfObjectList.Add(obj);
			obj.ObjectIndex = pdfObjectList.Count;
			return obj;
		}

		/// <summary>
		/// Same layout again, with a Japan1 CIDSystemInfo and two width ranges.
		/// </summary>
		private PDFObject AddSHIFTJISDescendantFonts(OUTLINETEXTMETRIC textmetric, String fontName)
		{
			PDFObject obj = new PDFObject();
			obj.AddAttribute("Type");
			obj.AddAttribute("Font");
			obj.AddAttribute("Subtype");
			obj.AddAttribute("CIDFontType2");
			obj.AddAttribute("BaseFont");
			obj.AddAttribute(PDFFont.EncodeFontName(fontName));
			obj.AddAttribute("WinCharSet", "80");

			PDFSubObject cidSystemInfo = new PDFSubObject();
			cidSystemInfo.AddAttribute("Registry(Adobe)");
			cidSystemInfo.AddAttribute("Ordering(Japan1)");
			cidSystemInfo.AddAttribute("Supplement", "2");
			obj.AddAttribute("CIDSystemInfo", cidSystemInfo);

			obj.AddAttribute("DW", "1000");

			obj.AddAttribute("W", "[ 1 95 500 231 632 500 ]");
			PDFObject fontDescriptor = AddFontDescription(fontName, textmetric, 0x06, "Type0");
			fontDescriptor.AddAttribute("Style", "<< /Panose <010502020400000000000000> >>");

			obj.AddAttribute("FontDescriptor", fontDescriptor);

			pdfObjectList.Add(obj);
			obj.ObjectIndex = pdfObjectList.Count;
			return obj;
		}

		/// <summary>
		/// Same layout again, with a Korea1 CIDSystemInfo and two width ranges.
		/// </summary>
		private PDFObject AddHANGEULDescendantFonts(OUTLINETEXTMETRIC textmetric, String fontName)
		{
			PDFObject obj = new PDFObject();
			obj.AddAttribute("Type");
			obj.AddAttribute("Font");
			obj.AddAttribute("Subtype");
			obj.AddAttribute("CIDFontType2");
			obj.AddAttribute("BaseFont");
			obj.AddAttribute(PDFFont.EncodeFontName(fontName));
			obj.AddAttribute("WinCharSet", "129");

			PDFSubObject cidSystemInfo = new PDFSubObject();
			cidSystemInfo.AddAttribute("Registry(Adobe)");
			cidSystemInfo.AddAttribute("Ordering(Korea1)");
			cidSystemInfo.AddAttribute("Supplement", "1");
			obj.AddAttribute("CIDSystemInfo", cidSystemInfo);

			obj.AddAttribute("DW", "1000");

			obj.AddAttribute("W", "[ 1 95 500 8094 8190 500 ]");
			PDFObject fontDescriptor = AddFontDescription(fontName, textmetric, 0x06, "Type0");
			fontDescriptor.AddAttribute("Style", "<< /Panose <010502020400000000000000> >>");

			obj.AddAttribute("FontDescriptor", fontDescriptor);

			pdfObjectList.Add(obj);
			obj.ObjectIndex = pdfObjectList.Count;
			return obj;
		}

		private PDFObject AddFontDescription(String fontName, OUTLINETEXTMETRIC textmetric, int flag, String subtype)
		{
			// Builds a FontDescriptor from the outline metrics passed in, appends it to the object
			// list and returns it. The caller decides with flag whether a font file is embedded.
			PDFObject obj = new PDFObject();
			obj.AddAttribute("Type");
			obj.AddAttribute("FontDescriptor");

			obj.AddAttribute("FontName");
			obj.AddAttribute(PDFFont.EncodeFontName(fontName));

			obj.AddAttribute("Subtype");
			obj.AddAttribute(subtype);

			obj.AddAttribute("Flags", flag.ToString());
			obj.AddAttribute("Ascent", textmetric.otmMacAscent.ToString());
			obj.AddAttribute("Descent", textmetric.otmMacDescent.ToString());
			obj.AddAttribute("CapHeight", textmetric.otmTextMetrics.tmHeight.ToString());
			obj.AddAttribute("ItalicAngle", textmetric.otmItalicAngle.ToString());
			// The weight is divided by 65 before it is converted to double, so with an integer
			// weight the result truncates. For example, weight 700 gives 10, sqrt(10) rounds to 3,
			// and StemV is 53; weight 400 gives 6, which rounds to 2, so StemV is 52.
			int StemV = 50 + (int)Math.Round(Math.Sqrt((double)(textmetric.otmTextMetrics.tmWeight / 65)));
			obj.AddAttribute("StemV", StemV.ToString());
			obj.AddAttribute("FontBBox", String.Format("[{0} {1} {2} {3}]",
				textmetric.otmrcFontBox.Left,
				textmetric.otmrcFontBox.Bottom,
				textmetric.otmrcFontBox.Right,
				textmetric.otmrcFontBox.Top));

			// Only simple TrueType fonts pass 0x20, so only they get a FontFile2 entry.
			if (flag == 0x20)
				obj.AddAttribute("FontFile2", AddFontFile(fontName));

			pdfObjectList.Add(obj);
			obj.ObjectIndex = pdfObjectList.Count;
			return obj;
		}

		private PDFObject AddFontFile(String fontName)
		{
			// A font is embedded once per base name; a matching earlier file is returned before
			// any new font data is read.
			String baseName = PDFFont.GetFontBaseName(fontName);
			for (int i = 0; i < fontFileList.Count; i++)
			{
				if (((PDFFontFileObject)fontFileList[i]).BaseFontName.Equals(baseName))
					return (PDFFontFileObject)fontFileList[i];
			}
			// Reads the data of the font currently selected into the GDI helper, so this only
			// holds the right face when it is called right after GetFontIndex has selected it.
			byte[] fontdata = GDI32API.Singleton.GetFontData();
			PDFFontFileObject fontFileObject = new PDFFontFileObject();
			fontFileObject.SetContent(fontdata);
			fontFileObject.BaseFontName = baseName;

			pdfObjectList.Add(fontFileObject);
			fontFileObject.ObjectIndex = pdfObjectList.Count;

			fontFileList.Add(fontFileObject);
			return fontFileObject;
		}
		/// <summary>
		/// Create the URL Action Dict
		/// </summary>
		public PDFObject CreateLinkURLObj(String url)
		{
			// Replaces any earlier URL action as the one CreateLinkObj will use. The URL is
			// escaped by PDFEncoder before it is wrapped in parentheses.
			lastLinkObject = new PDFObject();
			lastLinkObject.AddAttribute("S");
			lastLinkObject.AddAttribute("URI");
			lastLinkObject.AddAttribute("URI", "(" + PDFEncoder.PDFStringEncoder(url) + ")");

			pdfObjectList.Add(lastLinkObject);
			lastLinkObject.ObjectIndex = pdfObjectList.Count;
			return lastLinkObject;
		}
		/// <summary>
		/// Create a link annotation for the last URL action
		/// </summary>
		public PDFObject CreateLinkObj()
		{
			// Call CreateLinkURLObj first: the A entry takes whatever lastLinkObject holds now,
			// which is null before any URL has been created, and the same URL action is reused
			// until a new one replaces it.
			PDFObject linkObj = new PDFObject();
			linkObj.AddAttribute("Type");
			linkObj.AddAttribute("Annot");

			linkObj.AddAttribute("Subtype");
			linkObj.AddAttribute("Link");

			linkObj.AddAttribute("A", lastLinkObject);
			linkObj.AddAttribute("Border", "[0 0 0]");
			linkObj.AddAttribute("H");//Highlight method
			linkObj.AddAttribute("I");

			pdfObjectList.Add(linkObj);
			linkObj.ObjectIndex = PDFObjectList.Count;
			return linkObj;
		}

		public PDFObject CreateGoToLinkObj()
		{
			// Unlike CreateLinkObj, no A entry is set here; the annotation is returned with only
			// its type, subtype and an invisible border.
			PDFObject linkObj = new PDFObject();
			linkObj.AddAttribute("Type");
			linkObj.AddAttribute("Annot");

			linkObj.AddAttribute("Subtype");
			linkObj.AddAttribute("Link");

			linkObj.AddAttribute("Border", "[0 0 0]");

			pdfObjectList.Add(linkObj);
			linkObj.ObjectIndex = PDFObjectList.Count;
			return linkObj;
		}


		public int GetFontIndex(FontStyle fontStyle)
		{


			// Spaces are removed and the match ignores case, so "Times New Roman" becomes
			// "TimesNewRoman". The five names listed are treated as base fonts and get no GDI
			// lookup.
			String name = fontStyle.FontName.Replace(" ", "");
			OUTLINETEXTMETRIC textmetric = new OUTLINETEXTMETRIC();
			bool BaseFont = true;
			switch (name.ToLower())
			{
				case "timesnewroman": name = "TimesNewRoman"; break;
				case "helvetica": name = "Helvetica"; break;
				case "courier": name = "Courier"; break;
				case "symbol": name = "Symbol"; break;
				case "zapfdingbats": name = "ZapfDingbats"; break;
				default:
					// Any other family is created at size 760 and selected into the GDI helper;
					// later width and font-data reads in AddTrueTypeFont and AddFontFile depend on
					// this selection.
					Font font = new Font(fontStyle.FontName, 760);
					GDI32API.Singleton.SelectFont(font);
					if (GDI32API.Singleton.GetOutlineTextMetrics(ref textmetric))
					{
						// Uses the name reported by the Font object rather than the requested one,
						// so two requests that resolve to the same face map to the same cache
						// entry.
						name = font.Name.Replace(" ", "");
						BaseFont = false;
					}
					else
					{
						// When outline metrics are not available, the font falls back to the
						// TimesNewRoman base font and BaseFont stays true.
						long lasterror = GDI32API.GetLastError();
						lasterror = GetErrorCode(lasterror);
						name = "TimesNewRoman";
					}
					break;
			}


			// Symbol and ZapfDingbats never get a style suffix; every other name gets
			// ",BoldItalic", ",Bold" or ",Italic". For example, Arial in bold becomes
			// "Arial,Bold".
			if (fontStyle.IsBold && fontStyle.IsItalic)
			{
				if (name.Equals("TimesNewRoman"))
				{
					name += ",BoldItalic";
				}
				else if (name.Equals("Symbol") || name.Equals("ZapfDingbats"))
				{
				}
				else
				{
					name += ",BoldItalic";
				}
			}
			else if (fontStyle.IsBold)
			{
				if (name.Equals("Symbol") || name.Equals("ZapfDingbats"))
				{
				}
				else
				{
					name += ",Bold";
				}
			}
			else if (fontStyle.IsItalic)
			{
				if (name.Equals("TimesNewRoman"))
				{
					name += ",Italic";
				}
				else if (name.Equals("Symbol") || name.Equals("ZapfDingbats"))
				{
				}
				else
				{
					name += ",Italic";
				}
			}

			// The styled name is the cache key, so each name/style combination is created only
			// once; a later request for it returns the existing index.
			int index = fontList.IndexOf(name);

			if (index == -1)
			{
				if (BaseFont)
					index = AddFont(name);
				else
					index = AddTrueTypeFont(name, textmetric);
			}
			return index;
		}
		/// <summary>
		/// Apply the page size to every page and finish it
		/// </summary>
		public void Finish()
		{
			// Runs over every page in the pages object, so the last PageWidth and PageHeight
			// values win for the whole document.
			for (int i = 0; i < pages.PageCount; i++)
			{
				pages[i].Height = pageheight;
				pages[i].Width = pagewidth;
				pages[i].FinishPage();
			}
		}
		/// <summary>
		/// Create the next page
		/// </summary>
		public void NextPage()
		{
			// Moves to a page that already follows the current one when there is one, and creates
			// a new page only at the end.
			if (pages.HasNextPage)
			{
				CurrenPage = pages.NextPage();
			}
			else
			{
				CurrenPage = pages.NewPage();
			}
		}

		public int AddImage(PDFImageObject image)
		{
			// The image gets an object number from the shared list, but the return value is its
			// 0-based position in the image list.
			pdfObjectList.Add(image);
			image.ObjectIndex = pdfObjectList.Count;
			return imageObjectList.Add(image);
		}
		public ArrayList PDFObjectList
		{
			get
			{
				return pdfObjectList;
			}
		}

		public PdfHeaer Header
		{
			get
			{
				return header;
			}
		}
		public PDFPagesObject Pages
		{
			get
			{
				return pages;
			}

		}
		public ArrayList Fonts
		{
			get
			{
				return fontObjectList;
			}
		}
		public ArrayList Images
		{
			get
			{
				return imageObjectList;
			}
		}

		public PDFPageObject CurrenPage
		{
			get
			{
				return pages.CurrenPage;
			}
			set
			{
				pages.CurrenPage = value;
			}
		}

		public int PageWidth
		{
			get
			{
				return pagewidth;
			}
			set
			{
				pagewidth = value;
			}
		}

		public int PageHeight
		{
			get
			{
				return pageheight;
			}
			set
			{
				pageheight = value;
			}
		}

		public int ContentHeight
		{
			get
			{
				// Subtracts fixed margins of 15 and 20 from the page height; the default 842 gives
				// 807.
				return (int)(this.pageheight - 15L - 20L);
			}
		}

		public PDFAnchors Anchors
		{
			get
			{
				return anchors;
			}
		}

		public bool HasLinearized
		{
			get
			{
				return linearized != null;
			}
			set
			{
				// Only true has an effect: the dictionary is created and appended once, and
				// setting false never removes it.
				if (value == true)
				{
					if (linearized == null)
					{
						linearized = new PDFObject();
						linearized.AddAttribute("Linearized", "1.0");
						linearized.AddAttribute("O", "1000");
						linearized.AddAttribute("L", "10000000000");
						linearized.AddAttribute("H", "[10000000000 1000000]");
						linearized.AddAttribute("E", "10000000000");
						linearized.AddAttribute("N", "1000");
						linearized.AddAttribute("T", "10000000000");
						pdfObjectList.Add(linearized);
						linearized.ObjectIndex = pdfObjectList.Count;
					}
				}
			}
		}

		public PDFObject Linearized
		{
			get
			{
				return linearized;
			}
		}
		public PDFForm ArcoForm
		{
			get
			{
				// Reading this property has side effects: it always turns on the linearized
				// dictionary, and the first read creates the form, appends it to the object list
				// and links it from the catalog under AcroForm.
				HasLinearized = true;
				if (arcoform == null)
				{
					arcoform = new PDFForm(this);
					this.PDFObjectList.Add(arcoform);
					arcoform.ObjectIndex = this.PDFObjectList.Count;
					catalog.AddAttribute("AcroForm", arcoform);
				}
				return arcoform;
			}
		}
		public Color BGColor
		{
			get
			{
				return bgcolor;
			}
			set
			{
				bgcolor = value;
			}
		}
	}
}
