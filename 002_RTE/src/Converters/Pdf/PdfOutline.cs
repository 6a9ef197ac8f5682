using System;

namespace RTE.Converters.Pdf {
	/// <summary>
	/// Represents a base outline.
	/// </summary>
	public abstract class PdfOutlineItemBase : PdfDictionary {
		/// <summary>
		/// Adds a new item to the collection.
		/// </summary>
		/// <param name="item">The item to be added at the end of the collection.</param>
		public void Append(PdfOutlineItem item) {
			// With no children yet, the item becomes both First and Last.
			if(this.First == null) {
				this.First = this.Last = item;
			} else {
				// The new item is linked after the current Last in both directions, keeping the
				// sibling chain doubly linked.
				this.Last.Next = item;
				item.Prev = this.Last;
				this.Last = item;
			}
			// The item is registered with the document so it can be referenced as an object.
			Document.AddPdfObject(item);
			item.Parent = this;
			// Count covers direct children appended here only. Items added under a child do not
			// increase this count.
			this.Count++;
		}

		/// <summary>
		/// Gets or sets the first child of the collection.
		/// </summary>
		public PdfOutlineItem First {
			get {
				return this["First"] as PdfOutlineItem;
			} 
			set {
				this["First"] = value;
			}
		}
		
		/// <summary>
		/// Gets or sets the last child of the collection.
		/// </summary>				
		public PdfOutlineItem Last {
			get {
				return this["Last"] as PdfOutlineItem;
			} 
			set {
				this["Last"] = value;
			}
		}
		
		/// <summary>
		/// Gets or sets the total number of outline items.
		/// </summary>
		public int Count {
			get {
				PdfInteger count = this["Count"] as PdfInteger;
				if(count != null) {
					return count.Value;
				}
				return 0;
			} 
			set {
				this["Count"] = new PdfInteger(value);
			}
		}
	}
	
	/// <summary>
	/// Represents an outline.
	/// </summary>	
	public class PdfOutline : PdfOutlineItemBase {
		/// <summary>
		/// Initializes a new instance of the <see cref="PdfOutline"/> class.
		/// </summary>
		public PdfOutline() {
			// Only the root outline is given a Type. Items carry none.
			this["Type"] = new PdfName("Outlines");
		}
	}

	/// <summary>
	/// Represents a outline item.
	/// </summary>	
	public class PdfOutlineItem : PdfOutlineItemBase {
		/// <summary>
		/// Gets or sets the title of the outline item.
		/// </summary>
		public string Title {
			get {
				PdfString title = this["Title"] as PdfString;
				return title != null ? title.Text : string.Empty;
			} 
			set {
				this["Title"] = new PdfString(value);
			}
		}

		/// <summary>
		/// Gets or sets the parent of this outline item.
		/// </summary>
		public PdfOutlineItemBase Parent {
			get {
				return this["Parent"] as PdfOutlineItemBase;
			} 
			set {
				this["Parent"] = value;
			}
		}

		/// <summary>
		/// Gets or sets the previous outline item.
		/// </summary>
		public PdfOutlineItem Prev {
			get {
				return this["Prev"] as PdfOutlineItem;
			} 
			set {
				this["Prev"] = value;
			}
		}

		/// <summary>
		/// Gets or sets the next outline item.
		/// </summary>
		public PdfOutlineItem Next {
			get {
				return this["Next"] as PdfOutlineItem;
			} 
			set {
				this["Next"] = value;
			}
		}

		/// <summary>
		/// Gets or sets the destination that is displayed when this item is activated.
		/// </summary>
		public Destination Dest {
			get {
				return this["Dest"] as Destination;
			} 
			set {
				this["Dest"] = value;
			}
		}

		/// <summary>
		/// Gets or sets the action that is performed when this item is activated.
		/// </summary>
		public PdfAction Action {
			get {
				return this["A"] as PdfAction;
			} 
			set {
				this["A"] = value;
			}
		}

		/// <summary>
		/// Gets or sets a structure element represented by this outline item.
		/// </summary>
		public PdfDictionary SE {
			get {
				return this["SE"] as PdfDictionary;				
			} 
			set {
				this["SE"] = value;
			}
		}

		/// <summary>
		/// Gets or sets the color of the text that represents hte outline item.
		/// </summary>
		public PdfArray Color {
			get {
				return this["C"] as PdfArray;
			} 
			set {
				this["C"] = value;
			}
		}

		/// <summary>
		/// Gets or sets the font style used to display the outline item.
		/// </summary>
		public FontStyle FontStyle {
			get {
				PdfInteger i = this["F"] as PdfInteger;
				// A missing entry reads as Normal; the stored integer is cast straight to the enum
				// without validation.
				return i != null ? (FontStyle) i.Value : FontStyle.Normal;
			} 
			set {
				this["F"] = new PdfInteger(Convert.ToInt32(value));
			}
		}
	}
}
