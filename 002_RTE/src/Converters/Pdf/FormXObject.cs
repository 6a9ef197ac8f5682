/*
 * Represents a PDF form XObject, a stream whose dictionary entries are read and written through
 * typed properties and whose drawing operations are built in a separate content stream. Callers
 * draw into Content and set entries such as BBox and Resources. At output time the stream's own
 * data is reset and refilled from Content, and only then does the base stream write the dictionary
 * and data. Getters use an "as" cast, so a missing key or a value of another type reads as null.
 */
namespace RTE.Converters.Pdf
{
	/// <summary>
	/// CN:每一种XObject都用相应的PdfStream子类来表示。
	/// </summary>
	public class FormXObject : XObject
	{
		public PdfContentStream Content = new PdfContentStream();

		public FormXObject() : base("Form")
		{
		}

		//CN:输出之前清理一下自己，清除上次输出残余的内容
		//CN:把Content.Dictionary合并到本身dictionary
		//CN:输出
		public override void Output(PdfWriter writer)
		{
			Clear();
			Write(Content);
			base.Output(writer);
		}

		public PdfRectangle BoundingBox
		{
			get {return this["BBox"] as PdfRectangle;}
			set	{this["BBox"] = value;}
		}

		public PdfResource Resources
		{
			get 
			{
				// Reading creates and stores an empty resource dictionary when none is set, so
				// this getter never returns null and resources added to the result stay attached
				// to this form.
				PdfResource resource = this["Resources"] as PdfResource;
				if (resource == null)
				{
					resource = new PdfResource();
					this["Resources"] = resource;
				}
				return resource;
			}
			set
			{
				this["Resources"] = value;
			}
		}
		
		public int FormType
		{
			get 
			{
				// An absent FormType reads as 1, the PDF default, while setting it always writes
				// an explicit entry.
				PdfInteger i = this["FormType"] as PdfInteger;
				if (i != null)
					return i.Value;
				else
					return 1;
			}
			set
			{
				this["FormType"] = new PdfInteger(value);
			}
		}

		public TMatrix Matrix
		{
			get {return this["Matrix"] as TMatrix;}
			set {this["Matrix"] = value;}
		}

		public XObjectGroup Group
		{
			get {return this["Group"] as XObjectGroup;}
			set {this["Group"] = value;}
		}

		public PdfDictionary Reference
		{
			get {return this["Ref"] as PdfDictionary;}
			set {this["Ref"] = value;}
		}

		public PdfStream Metadata
		{
			get {return this["Metadata"] as PdfStream;}
			set {this["Metadata"] = value;}
		}

		public PdfDictionary PieceInfo
		{
			get {return this["PieceInfo"] as PdfDictionary;}
			set {this["PieceInfo"] = value;}
		}

		public PdfDateTime LastModified
		{
			get {return this["LastModified"] as PdfDateTime;}
			set {this["LastModified"] = value;}
		}

		public PdfInteger StructParent
		{
			get {return this["StructParent"] as PdfInteger;}
			set {this["StructParent"] = value;}
		}

		public PdfInteger StructParents
		{
			get {return this["StructParents"] as PdfInteger;}
			set {this["StructParents"] = value;}
		}

		public PdfDictionary OPI
		{
			get {return this["OPI"] as PdfDictionary;}
			set {this["OPI"] = value;}
		}

		public PdfDictionary OptionalContent
		{
			get {return this["OC"] as PdfDictionary;}
			set {this["OC"] = value;}
		}
	}
}
