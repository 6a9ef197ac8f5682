/*
 * Builds a PDF file in memory from objects. Each PDFObject collects dictionary tokens and may hold
 * a Flate-compressed stream. Pages, their content streams and the page tree add themselves to
 * doc.PDFObjectList and take the list count as their object number, so numbering is 1-based and
 * follows list order. PDFPageObject.FinishPage has to run before writing, because it adds the
 * MediaBox, Resources and Annots entries and the content stream. PDFWriter.Finish then writes the
 * header, every object with its offset, the cross-reference table and the trailer. Helpers encode
 * font names, text, colors and dates, and lay out table columns.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Imaging;
using System.Globalization;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;

namespace RTE.Convertor.PDF
{
	/// <summary>
	/// An indirect object. Its dictionary is a list of tokens: AddAttribute(token) writes /token,
	/// AddAttribute(key, value) writes /key value, and an object value is written as a reference
	/// (N 0 R) or, for a PDFSubObject, inline. A stream object also carries its data.
	/// </summary>
	public class PDFObject
	{
		/// <summary>
		/// A string token is written exactly as it is stored. A PDFObject token is written either
		/// as a reference or inline.
		/// </summary>
		private ArrayList tokens = new ArrayList();
		private int objectIndex;
		/// <summary>
		/// A null stream means a plain dictionary object. Once set, the stream holds the encoded
		/// bytes, not the raw data.
		/// </summary>
		private byte[] stream;

		public int ObjectIndex
		{
			get { return objectIndex; }
			set { objectIndex = value; }
		}

		public void AddAttribute(string token)
		{
			tokens.Add("/" + token);
		}

		public void AddAttribute(string key, string value)
		{
			tokens.Add("/" + key);
			tokens.Add(value);
		}

		public void AddAttribute(string key, PDFObject value)
		{
			tokens.Add("/" + key);
			tokens.Add(value);
		}

		/// <summary>The object as it stands in the file's body, from "N 0 obj" to "endobj".</summary>
		public virtual byte[] ToPDF()
		{
			MemoryStream output = new MemoryStream();
			StringBuilder head = new StringBuilder();
			head.AppendFormat("{0} 0 obj\n", objectIndex);
			// /Length takes the stored, already encoded byte count. Subclasses append their own
			// entries through the extra argument.
			head.Append(Dictionary(stream != null ? String.Format("/Length {0} /Filter /FlateDecode ", stream.Length) : ""));
			head.Append(stream != null ? "\nstream\n" : "\nendobj\n");
			Write(output, head.ToString());
			if(stream != null)
			{
				output.Write(stream, 0, stream.Length);
				Write(output, "\nendstream\nendobj\n");
			}
			return output.ToArray();
		}

		/// <summary>The dictionary with extra entries written at its end.</summary>
		protected virtual string Dictionary(string extra)
		{
			StringBuilder dictionary = new StringBuilder("<< ");
			foreach(object token in tokens)
			{
				PDFObject obj = token as PDFObject;
				// A PDFSubObject writes its entire dictionary in place, and its ObjectIndex goes
				// unused.
				if(obj is PDFSubObject)
					dictionary.Append(obj.Dictionary(""));
				else if(obj != null)
					dictionary.AppendFormat("{0} 0 R", obj.ObjectIndex);
				else
					dictionary.Append(token);
				dictionary.Append(' ');
			}
			return dictionary.Append(extra).Append(">>").ToString();
		}

		/// <summary>Makes this a stream object holding data, Flate-compressed.</summary>
		protected void SetStream(byte[] data)
		{
			// ToPDF labels these bytes /FlateDecode and takes /Length from their count.
			stream = new FlateCompress().Encode(data);
		}

		internal static void Write(Stream output, string text)
		{
			// A null encoding means code page 1252, so one character becomes one byte.
			byte[] bytes = PDFEncoder.convertToBytes(text, null);
			output.Write(bytes, 0, bytes.Length);
		}
	}

	/// <summary>A direct dictionary written inline where it is used.</summary>
	public class PDFSubObject : PDFObject
	{
	}

	public class PDFFont : PDFObject
	{
		public PDFFont(int fontNo, string subtype, string baseName)
		{
			// Every single-argument AddAttribute writes a name, so the calls pair up as /Type
			// /Font /Subtype /x /Name /Fn /BaseFont /name.
			AddAttribute("Type");
			AddAttribute("Font");
			AddAttribute("Subtype");
			AddAttribute(subtype);
			AddAttribute("Name");
			AddAttribute("F" + fontNo);
			AddAttribute("BaseFont");
			// The leading slash comes from AddAttribute, so only the body of the name is encoded.
			AddAttribute(EncodeFontName(baseName));
		}

		public void AddDescription(PDFObject description)
		{
			AddAttribute("FontDescriptor", description);
		}

		/// <summary>The name as a PDF name: characters outside ! to ~ and the delimiters as #xx.</summary>
		public static string EncodeFontName(string name)
		{
			StringBuilder encoded = new StringBuilder();
			foreach(byte b in PDFEncoder.convertToBytes(name, null))
			{
				// Byte 32 is escaped here, so "Times New Roman" becomes "Times#20New#20Roman".
				if(b < 33 || b > 126 || "()<>[]{}/%#".IndexOf((char)b) >= 0)
					encoded.AppendFormat("#{0:X2}", b);
				else
					encoded.Append((char)b);
			}
			return encoded.ToString();
		}

		/// <summary>The family without the style suffix: "Arial,Bold" gives "Arial".</summary>
		public static string GetFontBaseName(string name)
		{
			int comma = name.IndexOf(',');
			return comma < 0 ? name : name.Substring(0, comma);
		}
	}

	/// <summary>An embedded TrueType font file (FontFile2).</summary>
	public class PDFFontFileObject : PDFObject
	{
		private string baseFontName = "";
		private int length;

		public string BaseFontName
		{
			get { return baseFontName; }
			set { baseFontName = value; }
		}

		public void SetContent(byte[] data)
		{
			// /Length1 has to record the uncompressed size, so it is captured before SetStream
			// stores the encoded bytes.
			length = data.Length;
			SetStream(data);
		}

		protected override string Dictionary(string extra)
		{
			return base.Dictionary(String.Format("/Length1 {0} {1}", length, extra));
		}
	}

	/// <summary>The document's AcroForm: the list of its fields.</summary>
	public class PDFForm : PDFObject
	{
		private PDFDocument doc;
		private ArrayList fields = new ArrayList();

		public PDFForm(PDFDocument doc)
		{
			this.doc = doc;
		}

		public void AddField(PDFObject field)
		{
			fields.Add(field);
		}

		protected override string Dictionary(string extra)
		{
			// Field references use ObjectIndex, so each field must be numbered before ToPDF runs.
			StringBuilder list = new StringBuilder("/Fields [");
			foreach(PDFObject field in fields)
				list.AppendFormat("{0} 0 R ", field.ObjectIndex);
			list.Append("] ");
			list.Append("/NeedAppearances true /DA (/F1 0 Tf 0 g) /DR << /Font << ");
			// Fonts are named F1, F2 and so on by their position in doc.Fonts, the same way
			// FinishPage names them.
			for(int i = 0; i < doc.Fonts.Count; i++)
				list.AppendFormat("/F{0} {1} 0 R ", i + 1, ((PDFObject)doc.Fonts[i]).ObjectIndex);
			list.Append(">> >> ");
			return base.Dictionary(list + extra);
		}
	}

	/// <summary>An image XObject: JPEG data as it is, any other picture as 8-bit RGB on white.</summary>
	public class PDFImageObject : PDFObject
	{
		private byte[] data;
		private bool jpeg;

		public PDFImageObject(Image image, byte[] source)
		{
			AddAttribute("Type");
			AddAttribute("XObject");
			AddAttribute("Subtype");
			AddAttribute("Image");
			AddAttribute("Width", image.Width.ToString());
			AddAttribute("Height", image.Height.ToString());
			AddAttribute("ColorSpace");
			AddAttribute("DeviceRGB");
			AddAttribute("BitsPerComponent", "8");
			// A JPEG passes through unchanged only when its source bytes are supplied; otherwise
			// it is redrawn like any other picture.
			jpeg = image.RawFormat.Equals(ImageFormat.Jpeg) && source != null;
			if(jpeg)
			{
				data = source;
				return;
			}
			using(Bitmap bitmap = new Bitmap(image.Width, image.Height, PixelFormat.Format24bppRgb))
			{
				using(Graphics g = Graphics.FromImage(bitmap))
				{
					// Clearing to white first means transparent areas come out white.
					g.Clear(Color.White);
					g.DrawImage(image, 0, 0, image.Width, image.Height);
				}
				BitmapData bits = bitmap.LockBits(new Rectangle(0, 0, image.Width, image.Height), ImageLockMode.ReadOnly, PixelFormat.Format24bppRgb);
				// A row is copied at its full stride, which can be wider than Width*3 because of
				// padding.
				byte[] row = new byte[bits.Stride];
				byte[] rgb = new byte[image.Width * image.Height * 3];
				for(int y = 0; y < image.Height; y++)
				{
					// The address is computed as a long, so y*Stride cannot overflow int on tall
					// images.
					Marshal.Copy(new IntPtr(bits.Scan0.ToInt64() + (long)y * bits.Stride), row, 0, bits.Stride);
					for(int x = 0; x < image.Width; x++)
					{
						int i = (y * image.Width + x) * 3;
						// The bitmap stores each pixel as B,G,R, and the output wants R,G,B. Bytes
						// 10,20,30 become 30,20,10.
						rgb[i] = row[x * 3 + 2];
						rgb[i + 1] = row[x * 3 + 1];
						rgb[i + 2] = row[x * 3];
					}
				}
				// The bits are unlocked before the bitmap is disposed.
				bitmap.UnlockBits(bits);
				SetStream(rgb);
			}
		}

		public override byte[] ToPDF()
		{
			if(!jpeg)
				return base.ToPDF();
			MemoryStream output = new MemoryStream();
			// JPEG data keeps its DCTDecode form, so /Length is the raw source length and no Flate
			// step applies.
			Write(output, String.Format("{0} 0 obj\n{1}\nstream\n", ObjectIndex, Dictionary(String.Format("/Length {0} /Filter /DCTDecode ", data.Length))));
			output.Write(data, 0, data.Length);
			Write(output, "\nendstream\nendobj\n");
			return output.ToArray();
		}
	}

	/// <summary>
	/// One page: its content stream (written by the PDFRects) and its link and field annotations.
	/// FinishPage writes its size, resources and content.
	/// </summary>
	public class PDFPageObject : PDFObject
	{
		private PDFDocument doc;
		private PDFObject contents = new PDFContentObject();
		private StringBuilder content = new StringBuilder();
		private ArrayList annots = new ArrayList();
		private int width, height;

		private class PDFContentObject : PDFObject
		{
			public void SetData(byte[] data)
			{
				SetStream(data);
			}
		}

		public PDFPageObject(PDFDocument doc, PDFPagesObject parent)
		{
			this.doc = doc;
			AddAttribute("Type");
			AddAttribute("Page");
			AddAttribute("Parent", parent);
			AddAttribute("Contents", contents);
			// The page is added before its contents, so their numbers are consecutive. With 2
			// objects already in the list, the page is 3 and its contents 4.
			doc.PDFObjectList.Add(this);
			ObjectIndex = doc.PDFObjectList.Count;
			doc.PDFObjectList.Add(contents);
			contents.ObjectIndex = doc.PDFObjectList.Count;
		}

		public int Width
		{
			get { return width; }
			set { width = value; }
		}

		public int Height
		{
			get { return height; }
			set { height = value; }
		}

		/// <summary>Content stream operators, appended in drawing order.</summary>
		public StringBuilder Content
		{
			get { return content; }
		}

		public void AddAnnot(PDFObject annot)
		{
			annots.Add(annot);
		}

		public void FinishPage()
		{
			// Calling this before any other attributes are set makes MediaBox use the width and
			// height the renderer left.
			AddAttribute("MediaBox", String.Format("[0 0 {0} {1}]", width, height));
			// Each page lists every font (F1...) and every image (Im1...) by position in doc.Fonts
			// and doc.Images, whether it uses them or not.
			StringBuilder resources = new StringBuilder("<< /ProcSet [/PDF /Text /ImageC] /Font << ");
			for(int i = 0; i < doc.Fonts.Count; i++)
				resources.AppendFormat("/F{0} {1} 0 R ", i + 1, ((PDFObject)doc.Fonts[i]).ObjectIndex);
			resources.Append(">> /XObject << ");
			for(int i = 0; i < doc.Images.Count; i++)
				resources.AppendFormat("/Im{0} {1} 0 R ", i + 1, ((PDFObject)doc.Images[i]).ObjectIndex);
			AddAttribute("Resources", resources.Append(">> >>").ToString());
			if(annots.Count > 0)
			{
				StringBuilder list = new StringBuilder("[");
				foreach(PDFObject annot in annots)
					list.AppendFormat("{0} 0 R ", annot.ObjectIndex);
				AddAttribute("Annots", list.Append("]").ToString());
			}
			// The background rectangle comes first in the stream so all content paints over it.
			string background = "";
			if(doc.BGColor != Color.Empty)
				background = String.Format("{0} rg 0 0 {1} {2} re f\n", PDFColor.FromColor(doc.BGColor), width, height);
			((PDFContentObject)contents).SetData(PDFEncoder.convertToBytes(background + content, null));
		}
	}

	/// <summary>The page tree; it keeps a current page for the renderer.</summary>
	public class PDFPagesObject : PDFObject
	{
		private PDFDocument doc;
		private ArrayList pages = new ArrayList();
		private PDFPageObject current;

		public PDFPagesObject(PDFDocument doc)
		{
			this.doc = doc;
			AddAttribute("Type");
			AddAttribute("Pages");
			doc.PDFObjectList.Add(this);
			ObjectIndex = doc.PDFObjectList.Count;
		}

		public int PageCount
		{
			get { return pages.Count; }
		}

		public PDFPageObject this[int index]
		{
			get { return (PDFPageObject)pages[index]; }
		}

		public bool HasNextPage
		{
			// When current is null, IndexOf gives -1, so this is true as soon as any page exists,
			// and NextPage then returns the first page.
			get { return pages.IndexOf(current) < pages.Count - 1; }
		}

		public PDFPageObject NextPage()
		{
			// On the last page, this index runs past the list and the ArrayList indexer throws.
			return (PDFPageObject)pages[pages.IndexOf(current) + 1];
		}

		public PDFPageObject NewPage()
		{
			PDFPageObject page = new PDFPageObject(doc, this);
			pages.Add(page);
			return page;
		}

		public PDFPageObject CurrenPage
		{
			get { return current; }
			set { current = value; }
		}

		protected override string Dictionary(string extra)
		{
			StringBuilder kids = new StringBuilder("/Kids [");
			foreach(PDFPageObject page in pages)
				kids.AppendFormat("{0} 0 R ", page.ObjectIndex);
			// Kids follows page creation order, and /Count is the number of pages in this tree.
			return base.Dictionary(String.Format("{0}] /Count {1} {2}", kids, pages.Count, extra));
		}
	}

	/// <summary>Writes the document: header, objects, cross-reference table and trailer.</summary>
	public class PDFWriter
	{
		private PDFDocument doc;
		private byte[] pdf;

		public PDFWriter(PDFDocument doc)
		{
			this.doc = doc;
		}

		public void Finish()
		{
			MemoryStream output = new MemoryStream();
			byte[] header = doc.Header.ToPDF();
			output.Write(header, 0, header.Length);
			// Every character in this comment line is above 127, so its bytes mark the file as
			// holding binary data.
			PDFObject.Write(output, "%\u00e2\u00e3\u00cf\u00d3\n");
			// offsets[i] belongs to the object at list position i, whose number is i+1, and it is
			// the byte position before that object is written.
			long[] offsets = new long[doc.PDFObjectList.Count];
			for(int i = 0; i < offsets.Length; i++)
			{
				offsets[i] = output.Position;
				byte[] obj = ((PDFObject)doc.PDFObjectList[i]).ToPDF();
				output.Write(obj, 0, obj.Length);
			}
			long xref = output.Position;
			StringBuilder table = new StringBuilder();
			// Entry 0 is the free head with generation 65535, so the table size is the object
			// count plus 1. Each entry is exactly 20 bytes: 10 digits, a space, 5 digits, a space,
			// n, a space and a newline.
			table.AppendFormat("xref\n0 {0}\n0000000000 65535 f \n", offsets.Length + 1);
			foreach(long offset in offsets)
				table.AppendFormat("{0:D10} 00000 n \n", offset);
			// The trailer fixes Info as object 1 and Root as object 2, so those two list positions
			// must hold them.
			table.AppendFormat("trailer\n<< /Size {0} /Root 2 0 R /Info 1 0 R >>\nstartxref\n{1}\n%%EOF\n", offsets.Length + 1, xref);
			PDFObject.Write(output, table.ToString());
			pdf = output.ToArray();
		}

		public void Save(string path)
		{
			using(FileStream file = new FileStream(path, FileMode.Create, FileAccess.Write))
				Save(file);
		}

		public void Save(Stream stream)
		{
			// The file is built only once, so any change made after the first Save does not appear
			// in later saves.
			if(pdf == null)
				Finish();
			stream.Write(pdf, 0, pdf.Length);
		}
	}

	public static class PDFEncoder
	{
		/// <summary>Escapes \ ( and ) for a PDF literal string.</summary>
		public static string PDFStringEncoder(string text)
		{
			// Backslashes are escaped first so that the backslashes added afterwards are not
			// doubled. "a(b" becomes "a\(b".
			return text.Replace("\\", "\\\\").Replace("(", "\\(").Replace(")", "\\)").Replace("\r", "\\r").Replace("\n", "\\n");
		}

		/// <summary>The text in the given encoding; WinAnsi (code page 1252) when that is null.</summary>
		public static byte[] convertToBytes(string text, Encoding encoding)
		{
			if(encoding == null)
				encoding = Encoding.GetEncoding(1252);
			return encoding.GetBytes(text);
		}
	}

	public static class PDFUtils
	{
		public static string GetDateTime()
		{
			// The timestamp is local time and carries no zone offset.
			return "D:" + DateTime.Now.ToString("yyyyMMddHHmmss", CultureInfo.InvariantCulture);
		}

		/// <summary>
		/// Fills the column slots of a table from the cells of one row: span, width (fixed or percent
		/// of width), alignment, background and the table's padding and border. Slots still covered
		/// by a cell spanning rows from above are kept. The cursor goes to the row's first free slot.
		/// </summary>
		public static void GetColsInfoFromNode(HTMLNode tr, TableCols cols, int width)
		{
			// A fixed table width replaces the width that was passed in.
			if(cols.TableRect.Width > 0)
				width = cols.TableRect.Width;
			int slot = 0;
			for(int i = 0; i < tr.Nodes.Count; i++)
			{
				HTMLNode td = tr.Nodes[i];
				if(td.TagName != "td" && td.TagName != "th")
					continue;
				// Slots still held by a rowspan cell from an earlier row are skipped, and a null
				// slot ends the skipping.
				while(cols[slot] != null && cols[slot].RowSpan > 1 && cols[slot].IsUsed)
					slot++;
				Param attribute;
				// Math.Max turns a missing, zero or non-numeric span into 1.
				int colspan = (attribute = td.Param.ByName("colspan")) != null ? Math.Max(1, HTMLTree.FontSizeFromHTML(attribute.Value)) : 1;
				int rowspan = (attribute = td.Param.ByName("rowspan")) != null ? Math.Max(1, HTMLTree.FontSizeFromHTML(attribute.Value)) : 1;
				for(int s = slot; s < slot + colspan; s++)
				{
					if(cols[s] == null)
						cols.Add(new TableCol());
					// IsUsed false marks the slot as taken by a cell that starts in this row.
					cols[s].IsUsed = false;
					cols[s].RowSpan = rowspan;
					// Each slot takes the table's padding, border and colors, and -1 marks the
					// sizes as unset.
					cols.TableRect.AssignTo(cols[s].Rect);
					cols[s].Rect.Width = -1;
					cols[s].Rect.OrginWidth = -1;
					cols[s].Rect.Height = -1;
				}
				TableCol col = cols[slot];
				col.ColSpan = colspan;
				if((attribute = td.Param.ByName("width")) != null)
				{
					int w = HTMLTree.FontSizeFromHTML(attribute.Value);
					// A percentage is taken of the table width, so with width 600, "25%" gives
					// 150.
					col.Rect.Width = col.Rect.OrginWidth = attribute.Value.IndexOf('%') >= 0 ? width * w / 100 : w;
				}
				if((attribute = td.Param.ByName("height")) != null)
					col.Rect.Height = HTMLTree.FontSizeFromHTML(attribute.Value);
				if((attribute = td.Param.ByName("bgcolor")) != null)
					col.Rect.BgColor = HTMLTree.ColorFromHTML(attribute.Value);
				int index = td.Css.Css.IndexOf("background-color", CssType.ForAll, "");
				if(index != -1)
					col.Rect.BgColor = HTMLTree.ColorFromHTML(td.Css.Css[index].Value);
				index = td.Css.Css.IndexOf("align", CssType.ForAll, "");
				// A CSS align wins. Without one, th is centered.
				col.Rect.Align = index != -1 ? HTMLTree.AlignFromHtml(td.Css.Css[index].Value)
					: td.TagName == "th" ? Alignment.Center : Alignment.Default;
				slot += colspan;
			}
			// the slots without a fixed width share what the fixed ones leave
			int free = width, open = 0;
			for(int s = 0; s < cols.Count; s++)
			{
				if(cols[s].Rect.OrginWidth > 0)
					free -= cols[s].Rect.Width;
				else if(!(cols[s].RowSpan > 1 && cols[s].IsUsed))
					open++;
			}
			for(int s = 0; s < cols.Count; s++)
				if(cols[s].Rect.OrginWidth <= 0 && !(cols[s].RowSpan > 1 && cols[s].IsUsed))
					cols[s].Rect.Width = Math.Max(1, free / Math.Max(1, open));
			cols.First(false);
		}
	}

	/// <summary>An RGB color, 0 to 255 each, written as PDF's r g b between 0 and 1.</summary>
	public class PDFColor
	{
		private uint r, g, b;

		public PDFColor(uint r, uint g, uint b)
		{
			this.r = r;
			this.g = g;
			this.b = b;
		}

		public static PDFColor FromColor(Color color)
		{
			return new PDFColor(color.R, color.G, color.B);
		}

		public override string ToString()
		{
			// The color 255,128,0 is written as "1 0.502 0".
			return String.Format(CultureInfo.InvariantCulture, "{0:0.###} {1:0.###} {2:0.###}", r / 255.0, g / 255.0, b / 255.0);
		}
	}

	/// <summary>A link target: the node with that id and, once rendered, where it stands.</summary>
	public class PDFAnchor
	{
		public string ID = "";
		public HTMLNode IDNode;
		public PDFPageObject Page;
		public float Top;
	}

	#region Win32 text metrics (GDI32API)
	/// <summary>
	/// Sequential layout keeps the fields in their declared order, which must match the native
	/// structure field for field for the marshalling to work.
	/// </summary>
	[StructLayout(LayoutKind.Sequential)]
	public struct LPTEXTMETRIC
	{
		public int tmHeight;
		public int tmAscent;
		public int tmDescent;
		public int tmInternalLeading;
		public int tmExternalLeading;
		public int tmAveCharWidth;
		public int tmMaxCharWidth;
		public int tmWeight;
		public int tmOverhang;
		public int tmDigitizedAspectX;
		public int tmDigitizedAspectY;
		public byte tmFirstChar;
		public byte tmLastChar;
		public byte tmDefaultChar;
		public byte tmBreakChar;
		public byte tmItalic;
		public byte tmUnderlined;
		public byte tmStruckOut;
		public byte tmPitchAndFamily;
		public byte tmCharSet;
	}

	[StructLayout(LayoutKind.Sequential)]
	public struct RECT
	{
		public int Left;
		public int Top;
		public int Right;
		public int Bottom;
	}

	[StructLayout(LayoutKind.Sequential)]
	public struct POINT
	{
		public int X;
		public int Y;
	}

	[StructLayout(LayoutKind.Sequential)]
	public struct PANOSE
	{
		public byte bFamilyType;
		public byte bSerifStyle;
		public byte bWeight;
		public byte bProportion;
		public byte bContrast;
		public byte bStrokeVariation;
		public byte bArmStyle;
		public byte bLetterform;
		public byte bMidline;
		public byte bXHeight;
	}

	[StructLayout(LayoutKind.Sequential)]
	public struct OUTLINETEXTMETRIC
	{
		public uint otmSize;
		public LPTEXTMETRIC otmTextMetrics;
		public byte otmFiller;
		public PANOSE otmPanoseNumber;
		public uint otmfsSelection;
		public uint otmfsType;
		public int otmsCharSlopeRise;
		public int otmsCharSlopeRun;
		public int otmItalicAngle;
		public uint otmEMSquare;
		public int otmAscent;
		public int otmDescent;
		public uint otmLineGap;
		public uint otmsCapEmHeight;
		public uint otmsXHeight;
		public RECT otmrcFontBox;
		public int otmMacAscent;
		public int otmMacDescent;
		public uint otmMacLineGap;
		public uint otmusMinimumPPEM;
		public POINT otmptSubscriptSize;
		public POINT otmptSubscriptOffset;
		public POINT otmptSuperscriptSize;
		public POINT otmptSuperscriptOffset;
		public uint otmsStrikeoutSize;
		public int otmsStrikeoutPosition;
		public int otmsUnderscoreSize;
		public int otmsUnderscorePosition;
		public IntPtr otmpFamilyName;
		public IntPtr otmpFaceName;
		public IntPtr otmpStyleName;
		public IntPtr otmpFullName;
	}
	#endregion
}
