namespace RTE.Converters.Pdf {
	/// <summary>
	/// Represents a base page.
	/// </summary>
	public abstract class PdfPageBase : PdfDictionary {
		/// <summary>
		/// Initializes a new instance of the <see cref="PdfPageBase"/> class with the specified name.
		/// </summary>
		/// <param name="type">The type of the page object.</param>
		public PdfPageBase(string type) : base(type) {
		}

		/// <summary>
		/// Gets the value of the dictionary entry from the parent pages.
		/// </summary>
		/// <param name="key">The key of the dictionary entry.</param>
		/// <returns>The value found in the nearest parent, or <b>null</b>.</returns>
		private PdfObject GetValueFromParent(string key) {
			// The search walks up through every ancestor, so the nearest tree that defines the key
			// wins.
			for(PdfPageTree tmp = this.Parent; tmp != null; tmp = tmp.Parent) {
				if(tmp[key] != null) {
					return tmp[key];
				}
			}
			return null;
		}

		/// <summary>
		/// Gets or sets the pages in which this page is in.
		/// </summary>
		/// <value>A <see cref="PdfPageTree"/> instance in which this page is in.</value>
		public PdfPageTree Parent {
			get {
				return this["Parent"] as PdfPageTree;
			} 
			set {
				this["Parent"] = value;
			}
		}
				
		/// <summary>
		/// Gets or sets a dictionary of resources used by the page's content stream.
		/// </summary>
		/// <value>A <see cref="PdfResource"/> instance. Note that this field is required.</value>
		public PdfResource Resources {
			get {
				PdfResource res = this["Resources"] as PdfResource;
				if(res == null) {
					// Resources set on the page itself take priority over inherited ones. The
					// result may still be null if no ancestor has them.
					res = GetValueFromParent("Resources") as PdfResource;
				}
				return res;
			} 
			set {
				this["Resources"] = value;
			}
		}

		/// <summary>
		/// Gets or sets the rectangle that defines the boundaries of the physical medium on which the page is intended to be displayed or printed.
		/// </summary>
		/// <value>
		/// A <see cref="PdfRectangle"/> instance. Note that this field has to be either provided or inherited from the parent pages.
		/// </value>
		public PdfRectangle MediaBox {
			get {
				PdfRectangle mediaBox = this["MediaBox"] as PdfRectangle;
				if(mediaBox == null) {
					// The MediaBox is inherited when the page does not set one, and is null if no
					// ancestor provides it either.
					mediaBox = GetValueFromParent("MediaBox") as PdfRectangle;
				}
				return mediaBox;
			} 
			set {
				this["MediaBox"] = value;
			}
		}

		/// <summary>
		/// Gets or sets the rectangle that defines the visible region of the page.
		/// </summary>
		/// <value>
		/// A <see cref="PdfRectangle"/> specifying the visible region of the page.
		/// </value>
		public PdfRectangle CropBox {
			get {
				PdfRectangle cropBox = this["CropBox"] as PdfRectangle;
				if(cropBox == null) {
					cropBox = GetValueFromParent("CropBox") as PdfRectangle;
				}
				return cropBox;
			} 
			set {
				this["CropBox"] = value;
			}
		}

		/// <summary>
		/// Gets or sets the number of degrees by which the page should be rotated when displayed or printed.
		/// </summary>
		/// <value>An integer that should be a multiple of 90. The default value is zero.</value>
		public int Rotate {
			get {
				PdfInteger r = this["Rotate"] as PdfInteger;
				if(r == null) {
					// An own value of 0 is still found and is not replaced by a parent's value.
					// Only a missing entry falls back to a parent, then to 0.
					r = GetValueFromParent("Rotate") as PdfInteger;
				}
				return r != null ? r.Value : 0;
			} 
			set {
				// The value is stored as given; it is not checked to be a multiple of 90.
				this["Rotate"] = new PdfInteger(value);
			}
		}
	}
}
