/*
 * Defines basic PDF value objects and several dictionaries built on them: booleans, integers,
 * null, date and hex strings, rectangles, encoded text strings, filter lists, a name tree and the
 * font base class. Each object formats itself in Output through a PdfWriter. The name tree keeps
 * its entries and children in lists and turns them into Names, Kids and Limits entries only during
 * Output, so entries can be added in any order before writing.
 */
using System;
using System.Collections;
using System.Text;
using RTE.Converters.CodeLib;

namespace RTE.Converters.Pdf
{
	internal class PdfBoolean : PdfObject
	{
		public bool Value;

		public PdfBoolean(bool value)
		{
			Value = value;
		}

		public override void Output(PdfWriter writer)
		{
			// bool.ToString gives "True" or "False", and lowering yields the PDF keywords true and
			// false.
			writer.Write(Value.ToString().ToLower());
		}
	}

	public class PdfDateTime : PdfString
	{
		//"D:YYYYMMDDhhmmss+XX'mm'" to pdfdatetime ::: "D:20050707180000+08'00'"
		public DateTime Value;

		public PdfDateTime(DateTime value) 
		{
			Value = value;
			Text = ToPdfDateTime(Value);
		}

		public static string ToPdfDateTime(DateTime time)
		{
			string zone, offset;
			// The result is D:YYYYMMDDHHmmss followed by Z at zero offset, or by a signed
			// hours'minutes' offset; the offset is the local zone's offset for that date.
			string t = time.ToString("yyyyMMddHHmmss");
			TimeSpan span = TimeZone.CurrentTimeZone.GetUtcOffset(time);

			if (span.Equals(TimeSpan.Zero))
			{
				zone = "Z";
				offset = "";
			}
			else
			{
				// Duration drops the sign so hours and minutes print as positive: an offset of
				// -5:30 gives "-05'30'" and +8:00 gives "+08'00'".
				zone = (span.TotalMinutes>0 ? "+" : "-");
				TimeSpan ts = span.Duration();
				offset = String.Format("{0:D2}'{1:D2}'", ts.Hours, ts.Minutes);
			}

			return String.Format("D:{0}{1}{2}", t, zone, offset);
		}

	}
	
	//CN: used in Function (=> used in Pattern, Shading, Color, ...)
	public class PdfHexString : PdfObject
	{
		private byte[] bytes;
		public byte[] Data
		{
			get { return bytes; }
			set { bytes = value; }
		}

		public PdfHexString(byte[] data)
		{
			this.bytes = data;
			// The flag is cleared because the opening angle bracket is itself a PDF delimiter.
			needStartSeparator = false;
		}

		public PdfHexString(string text)
		{
			this.bytes = Bin2Hex.Decode(text);
			needStartSeparator = false;
		}

		public override void Output(PdfWriter writer)
		{			
			writer.Write("<");			
			writer.Write(Bin2Hex.Encode(bytes));
			writer.Write(">");
		}
	}
	
	public class PdfInteger : PdfObject
	{
		public int Value;
		
		public PdfInteger() : this(0){ }
		public PdfInteger(int value)
		{
			Value = value;
			needEndSeparator = true;
		}
		
		public PdfInteger(long value)
		{
			// Values above Int32.MaxValue throw OverflowException instead of wrapping on the cast.
			if (value > Int32.MaxValue)
				throw new OverflowException("value too big");
			Value = (int)value;
			needEndSeparator = true;
		}

		public override string ToString()
		{
			return Value.ToString();
		}

		public override void Output(PdfWriter writer)
		{
			writer.Write(Value.ToString());
		}
	}

	internal class PdfNameTreeNode : PdfDictionary
	{				
		public PdfArray Kids
		{
			get { return this["Kids"] as PdfArray; }
			set	{ this["Kids"] = value; }
		}
		
		public PdfArray Names
		{
			get { return this["Names"] as PdfArray; }
			set	{ this["Names"] = value; }
		}

		public PdfArray Limits
		{
			get { return this["Limits"] as PdfArray; }
			set	{ this["Limits"] = value; }
		}

		public void Add(string name, PdfObject pdfobj)
		{
			// Adding an entry or a child clears the cached limits, so GetLimits recomputes them.
			Items.Add(new Pair(name, pdfobj));
			LimitCalculated = false;
		}

		public void Add(PdfNameTreeNode node)
		{
			// The child is registered with the owning document through AddPdfObject before it
			// joins kids.
			Document.AddPdfObject(node);
			kids.Add(node);
			LimitCalculated = false;
		}

		public ArrayList GetLimits()
		{
			//lowest - highest
			if (LimitCalculated) return limitkeys;

			// Results stay cached until the next Add. A leaf sorts its own entries by key and
			// takes the first and last, so it must hold at least one entry. A node with kids
			// gathers every kid's limits, and callers use the first and last of the list as the
			// node's range.
			limitkeys = new ArrayList();

			if (kids.Count == 0)
			{// it has no kid. return its keys
				Items.Sort(new CompareItemByKey());
				limitkeys.Add(((Pair)Items[0]).Left.ToString());
				limitkeys.Add(((Pair)Items[Items.Count-1]).Left);
			}
			else
			{
				foreach (object obj in kids)
				{
					PdfNameTreeNode kid = (PdfNameTreeNode)obj;
					limitkeys.AddRange(kid.GetLimits());
				}
			}
			limitkeys.Sort(new IntComparer());
			
			LimitCalculated = true;

			return limitkeys;
		}

		public override void Output(PdfWriter writer)
		{
			if(kids.Count == 0)
			{//leaf node -- Names entry
				// A leaf writes Names as alternating key and value, sorted by key, so entries b
				// then a come out as (a) value-a (b) value-b.
				Items.Sort(new CompareItemByKey());
				PdfArray items = new PdfArray();
				
				foreach (object obj in Items)
				{
					Pair pair = (Pair)obj;
					items.Add(new PdfString((string)pair.Left));
					items.Add((PdfObject)pair.Right);
				}
				Names = items;
			}
			else
			{
				//root node -- Kids entry
				kids.Sort(new CompareKidByLimit());
				PdfArray items = new PdfArray();
				foreach (object obj in kids)
				{
					items.Add((PdfObject)obj);
				}
				Kids = items;
			}

			//not root node -- Limits entry
			if (!IsRoot)
			{
				// Only non-root nodes get Limits; PdfNameTree sets IsRoot and writes none.
				ArrayList limits = GetLimits();
				PdfArray items = new PdfArray();
				items.Add(new PdfString((string)limits[0]));
				items.Add(new PdfString((string)limits[limits.Count-1]));
				Limits = items;
			}

			base.Output(writer);
		}

		protected bool IsRoot = false;
		protected ArrayList Items = new ArrayList();
		protected ArrayList kids = new ArrayList();
		private ArrayList limitkeys;
		protected bool LimitCalculated = false;

		internal class CompareItemByKey : IComparer
		{
			int IComparer.Compare(Object x, Object y)
			{
				Pair one = (Pair)x;
				Pair other = (Pair)y;
				return ((string)one.Left).CompareTo((string)other.Left);
			}
		}
		
		internal class CompareKidByLimit : IComparer
		{
			int IComparer.Compare(Object x, Object y)
			{
				PdfNameTreeNode one = (PdfNameTreeNode)x;
				PdfNameTreeNode other = (PdfNameTreeNode)y;
				// Kids compare by the first element of their limits, which is their lowest key, so
				// the Kids array runs in key order.
				return ((string)one.GetLimits()[0]).CompareTo(other.GetLimits()[0].ToString());
			}
		}
	}

	internal class PdfNameTree : PdfNameTreeNode
	{
		public PdfNameTree()
		{
			IsRoot = true;
		}
	}

	internal class PdfNull : PdfObject
	{
		/// <summary>
		/// The private constructor makes Value the only instance, so PDF null is shared by
		/// reference.
		/// </summary>
		private PdfNull() 
		{
			needEndSeparator = true;
		}

		public override string ToString()
		{
			return "null";
		}

		public override void Output(PdfWriter writer)
		{
			writer.Write("null");
		}

		public static readonly PdfNull Value = new PdfNull();
	}

	/// <summary>
	/// IO and basic operation to PdfArray
	/// (In many cases it is PdfArray not PdfObject or array that has a rectangle specified)
	/// </summary>
	public class PdfRectangle : PdfArray
	{

		//Rectangle是组成PdfArray的基本元素，并且从array转换的时候需要base-type[not use generic]
		private PdfReal llx, lly, urx, ury; //ll:lower-left; ur:upper-right

		public PdfRectangle() : this(0, 0, 0, 0) {}
		public PdfRectangle(PaperSize size) : this(0, 0, size.Width, size.Height) {}

		//Construct a Rectangle Object from you input arugments
		public PdfRectangle(double x, double y, double w, double h)
		{
			// The rectangle is stored by its corners, so (10, 20, 100, 50) holds 10 20 110 70;
			// Width and Height are recovered by subtraction.
			llx = new PdfReal(x);
			lly = new PdfReal(y);
			urx = new PdfReal(x+w);
			ury = new PdfReal(y+h);
			Items.Add(llx);
			Items.Add(lly);
			Items.Add(urx);
			Items.Add(ury);
		}

		//CN: convert a array to Rectangle motivated by practical requiring after array input
		public static PdfRectangle ConvertValue(PdfArray array)
		{
			// The array needs at least four elements, in the order lower-left x, lower-left y,
			// upper-right x, upper-right y.
			PdfRectangle rect = new PdfRectangle();
			rect.llx = PdfReal.ConvertValue((PdfObject)array.Items[0]);
			rect.lly = PdfReal.ConvertValue((PdfObject)array.Items[1]);
			rect.urx = PdfReal.ConvertValue((PdfObject)array.Items[2]);
			rect.ury = PdfReal.ConvertValue((PdfObject)array.Items[3]);
			// The items are the four converted reals, so setters change the written items.
			rect.Items.Clear();
			rect.Items.Add(rect.llx);
			rect.Items.Add(rect.lly);
			rect.Items.Add(rect.urx);
			rect.Items.Add(rect.ury);
			return rect;
		}

		public double Left
		{
			get { return llx.Value; }
			set { llx.Value = value; }
		}
		public double Bottom
		{
			get { return lly.Value; }
			set { lly.Value = value; }
		}
		public double Right
		{
			get { return urx.Value; }
			set { urx.Value = value; }
		}
		public double Top
		{
			get { return ury.Value; }
			set { ury.Value = value; }
		}
		public double Width
		{
			get { return Right - Left; }
		}
		public double Height
		{
			get { return Top - Bottom; }
		}
	}
	
	//reserved
	internal class PdfTextString : PdfString
	{
		public PdfTextString(Encoding encoding)
		{
			Encoding = encoding;
		}

		public PdfTextString(Encoding encoding, string text)
		{
			Encoding = encoding;
			Text = text;
		}

		public Encoding Encoding
		{
			get 
			{
				return encoding;
			}
			set
			{
				encoding = value;
				// A null encoding throws, because Text needs it to produce the bytes.
				if (encoding == null)
				{
					throw new NullReferenceException("PdfTextString.Encoding");
				}
			}
		}

		public override string Text
		{
			get 
			{ 
				return text; 
			}
			set 
			{ 
				text = value; 
				// The bytes are derived from the text on each assignment, so a later Encoding
				// change does not re-encode the current text.
				data = encoding.GetBytes(text);
			}
		}
	}
	
	//CN: filter(s) required when reading/writing
	//  the top member of stack is first filter.
	//  read: first filter sits at the top==>>操作the semantics of decoding
	//  write: first filter sits at the bottom==>>the semantics of writing. ==>> default: writing

	public class StreamFilters : PdfArray
	{
		public StreamFilters() {}

		public void Add(StreamFilter filter)
		{
			// Filters form a stack at index 0: adding A then B gives [B A], and Remove then
			// returns B, parsing its name back into the enum.
			Items.Insert(0, new PdfName(filter.ToString()));
		}

		public StreamFilter Remove()
		{
			string name = ((PdfName)Items[0]).Name;
			StreamFilter result = (StreamFilter)Enum.Parse(typeof(StreamFilter), name);
			Items.RemoveAt(0);
			return result;
		}

		/// <summary>
		/// A single filter is written as a bare name, as PDF allows, and several filters as an
		/// array.
		/// </summary>
		public override void Output(PdfWriter writer)
		{
			//if only one filter
			if (Length == 1)
				((PdfName)Items[0]).Output(writer);
			else
				base.Output(writer);
		}
	}

	public abstract class PdfFont : PdfDictionary
	{
		public string ResourceKey;

		public PdfFont(string fontType) : base("Font", fontType)
		{			
		}

		public bool HasResourceKey(PdfDocument pdfdoc)
		{
			// True only when the font belongs to the given document, is an indirect object and has
			// a non-blank resource key.
			return (pdfdoc == Document && ResourceKey!=null && ResourceKey.Trim()!="" && IsIndirect);
		}

		public override string ToString()
		{
			return BaseFont;
		}
		
		//CN: [basefont || base14font]
		public string BaseFont
		{
			get 
			{
				// A missing BaseFont reads as null, so ToString can return null.
				PdfName name = this["BaseFont"] as PdfName;
				if (name != null)
					return name.Name;
				else
					return null;
			}
			set	{ this["BaseFont"] = new PdfName(value); }
		}
		
		public CMapStream ToUnicode
		{
			get { return this["ToUnicode"] as CMapStream; }
			set	{ this["ToUnicode"] = value; }
		}

		public static PdfFont From(System.Drawing.Font font)
		{
			// Spaces are removed from the family name and the style follows a comma, so bold
			// italic "My Font" becomes "MyFont,BoldItalic" and italic alone becomes
			// "MyFont,Italic"; the Chinese Song family instead returns a predefined Chinese font
			// with no style suffix.
			string name = font.Name.Replace(" ", "");
			if (name == "宋体")
			{
				return ChineseFont.AdobeSong;
			}

			if (font.Bold)
			{
				name += ",Bold";
			}
			if (font.Italic)
			{
				if (!font.Bold)
					name += ",";
				name += "Italic";
			}
			return new TrueTypeFont(name);
		}
	}
}
