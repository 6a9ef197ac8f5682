namespace RTE.Converters.Pdf {
	/// <summary>
	/// Represents a PDF page label range.
	/// </summary>
	public class PageLabelRange : PdfDictionary {
		/// <summary>
		/// Start page index of this range. It is a plain field, not a dictionary entry, so it is
		/// never written out with the dictionary.
		/// </summary>
		public int PageIndex = 0;
		/// <summary>
		/// Initializes a new instance of the <see cref="PageLabelRange"/> class.
		/// </summary>
		public PageLabelRange() : base("PageLabel") {
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="PageLabelRange"/> class using the specified numbering style.
		/// </summary>
		/// <param name="style">The range's numbering style.</param>
		public PageLabelRange(NumberingStyle style) {
			// This constructor and the next do not call the "PageLabel" base constructor, so those
			// ranges get no type name from it.
			this.Style = style;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="PageLabelRange"/> class using the specifid starting page index and numbering style.
		/// </summary>
		/// <param name="pageIndex">The page index to start this range.</param>
		/// <param name="style">The range's numbering style.</param>
		public PageLabelRange(int pageIndex, NumberingStyle style) {
			this.PageIndex = pageIndex;
			this.Style = style;
		}
	
		/// <summary>
		/// Gets or sets the numbering style.
		/// </summary>
		public NumberingStyle Style {
			get {
				// Returns null when no style is set, rather than None.
				return this["S"] as NumberingStyle;
			} 
			set {
				this["S"] = value;
			}
		}
		
		/// <summary>
		/// Gets or sets the prefix for page labels.
		/// </summary>
		public string Prefix {
			get {
				PdfString str = this["P"] as PdfString;
				// A missing prefix reads as an empty string, the same as an explicitly empty one.
				return str != null ? str.Text : string.Empty;
			} 
			set {
				this["P"] = new PdfString(value);
			}
		}

		/// <summary>
		/// Gets or sets the strating value for page labels.
		/// </summary>
		public int Start {
			get {
				PdfInteger n = this["St"] as PdfInteger;
				// Defaults to 1 when absent, so the first page of a range is labelled 1 unless St
				// is set.
				return n != null ? n.Value : 1;
			} 
			set {
				this["St"] = new PdfInteger(value);
			}
		}		
	}
	
	/// <summary>
	/// Specifies the numbering style.
	/// </summary>
	public class NumberingStyle : PdfName {
		/// <summary>
		/// The constructor is private, so only the fixed instances below can exist.
		/// </summary>
		private NumberingStyle(string code) : base(code) {}
		
		/// <summary>
		/// No numbering.
		/// </summary>
		public static readonly NumberingStyle None = new NumberingStyle("");

		/// <summary>
		/// Arabic decimals.
		/// </summary>
		public static readonly NumberingStyle ArabicDecimal = new NumberingStyle("D");
		
		/// <summary>
		/// Uppercase Roman numerals.
		/// </summary>
		public static readonly NumberingStyle RomanUppercase = new NumberingStyle("R");

		/// <summary>
		/// Lowercase Roman numerals.
		/// </summary>
		public static readonly NumberingStyle RomanLowercase = new NumberingStyle("r");

		/// <summary>
		/// Uppercase letters.
		/// </summary>
		public static readonly NumberingStyle LettersUppercase = new NumberingStyle("A");

		/// <summary>
		/// Lowercase letters.
		/// </summary>
		public static readonly NumberingStyle LettersLowercase = new NumberingStyle("a");
	}	
}
