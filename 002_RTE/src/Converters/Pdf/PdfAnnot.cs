using System;

namespace RTE.Converters.Pdf
{
	internal class PdfAnnotation : PdfDictionary
	{
		public PdfAnnotation(string annottype):base("Annot", annottype){}

		// A rectangle specifying the location of the annotation on the page.
		public PdfRectangle Rect
		{
			get
			{
				return this["Rect"] as PdfRectangle;
			}
			set
			{
				this["Rect"] = value;
			}
		}

		// The text that will be displayed when the cursor hovers over the annotation.
		public string Contents
		{
			get
			{
				PdfString str=this["Contents"] as PdfString;
				if(str!=null)
				{
					return str.Text;
				}
				return string.Empty;
			}
			set
			{
				this["Contents"]=new PdfString(value);
			}
		}

		// The page that contains this annotation.
		public PdfPage Page
		{
			get
			{
				return this["P"] as PdfPage;
			}
			set
			{
				this["P"] = value;
			}
		}

		
		public string Name
		{
			get
			{
				PdfString str=this["NM"] as PdfString;
				if(str!=null)
				{
					return str.Text;
				}

				return string.Empty;
			}
			set
			{
				this["NM"] = new PdfString(value);
			}
		}

		public DateTime ModifiedDate
		{
			get
			{
				PdfDateTime datetime=this["M"] as PdfDateTime;
				if(datetime!=null)
				{
					return datetime.Value;
				}
				// A missing date reads as DateTime.MinValue.
				return DateTime.MinValue;
			}
			set
			{
				this["M"]=new PdfDateTime(value);
			}
		}

		public AnnotationFlag Flags
		{
			get
			{
				PdfInteger flags=this["F"] as PdfInteger;
				if(flags!=null)
				{
					return (AnnotationFlag)flags.Value;
				}
				return AnnotationFlag.None;
			}
			set
			{
				this["F"]=new PdfInteger(Convert.ToInt32(value));
			}
		}
		
		public AnnotationBorder Border
		{
			get
			{
				return this["Border"] as AnnotationBorder;
			}
			set
			{
				this["Border"]=value;
			}
		}

		public AnnotationBorderStyle BorderStyle
		{
			get
			{
				return this["BS"] as AnnotationBorderStyle;
			}
			set
			{
				this["BS"]=value;
			}
		}

		
		public AnnotationAppearance Appearance
		{
			get
			{
				// Reading this property creates and stores an empty appearance when none exists,
				// so a plain read adds a key to the output.
				AnnotationAppearance ap = this["AP"] as AnnotationAppearance;
				if(ap==null)
				{
					ap=new AnnotationAppearance();
					this["AP"]=ap;
				}
				return ap;
			}
			set
			{
				this["AP"]=value;
			}
		}

		public string AppearanceState
		{
			get
			{
				PdfName str=this["AS"] as PdfName;
				if(str!=null)
				{
					return str.Name;
				}
				return string.Empty;
			}
			set
			{
				this["AS"]=new PdfName(value);
			}
		}


		public PdfArray Color
		{
			get
			{
				return this["C"] as PdfArray;
			}
			set
			{
				this["C"]=value;
			}
		}

		
		// The action to be performed when this annotation is opened.
		public PdfAction Action
		{
			get
			{
				return this["A"] as PdfAction;
			}
			set
			{
				this["A"] = value;
			}
		}
		
		public PdfDictionary AdditionalActions
		{
			get
			{
				return this["AA"] as PdfDictionary;
			}
			set
			{
				this["AA"]=value;
			}
		}
		
		// parent element in the structure tree
		public int StructParent
		{
			get
			{
				PdfInteger ib=this["StructParent"] as PdfInteger;
				if(ib!=null)
				{
					return ib.Value;
				}
				// A missing entry reads as 0, which cannot be told apart from an explicit 0.
				return 0;
			}
			set
			{
				this["StructParent"]=new PdfInteger(value);
			}
		}
		
		
		// The optional content group or membership dictionary represented by this annotation.
		public PdfDictionary OptionalContent
		{
			get
			{
				return this["OC"] as PdfDictionary;
			}
			set
			{
				this["OC"] = value;
			}
		}
		

	}

	/// <summary>
	/// Link annotation. A link annotation represents either a hypertext link to a destination elsewhere 
	/// in the document or an action to be performed.
	/// </summary>
	internal class LinkAnnot : PdfAnnotation
	{
		public LinkAnnot():base("Link"){}
		
		public Destination Dest
		{
			get
			{
				return this["Dest"] as Destination;
			}
			set
			{
				this["Dest"]=value;
			}
		}
		
		// A URI action formerly associated with this annotation.
		public URIAction PreviousAction
		{
			get
			{
				return this["PA"] as URIAction;
			}
			set
			{
				this["PA"]=value;
			}
		}
		
		public PdfArray QuadPoints
		{
			get
			{
				return this["QuadPoints"] as PdfArray;
			}
			set
			{
				this["QuadPoints"]=value;
			}
		}
	}

	internal class WatermarkAnnot : PdfAnnotation
	{
		public WatermarkAnnot() : base("Watermark"){;}
		public FixedPrint FixedPrint
		{
			get
			{
				return this["FixedPrint"] as FixedPrint;
			}
			set
			{
				this["FixedPrint"] = value;
			}
		}
	}
}
