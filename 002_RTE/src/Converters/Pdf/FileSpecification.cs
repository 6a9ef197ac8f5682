namespace RTE.Converters.Pdf
{
	/// <summary>
	/// A file specification. F gives the path and EF maps keys to embedded file streams.
	/// </summary>
	class FileSpecification : PdfDictionary
	{
		public FileSpecification() : base("Filespec") { }

		//
		// Summary:
		//     (Optional) The name of the file system to be used to interpret this file specification.
		public string FileSystem
		{
			get
			{
				PdfName value = this["FS"] as PdfName;
				if (value != null)
					return value.Value;
				else
					return string.Empty;
			}
            // Setting FS writes the name, and an empty string still produces an entry.
            set{ this["FS"] = new PdfName(value); }
		}
		//
		// Summary:
		//     A file specification string identifying a file.
		public string FilePath
		{
			get
			{
				PdfString value = this["F"] as PdfString;
				if (value != null)
					return value.Value;
				else
					return string.Empty;
			}
            set{ this["F"] = new PdfString(value); }
		}
		public PdfDictionary EmbeddedFile
		{
            get { return this["EF"] as PdfDictionary; }
			// EF should map F to an EmbededFileStream, so that the stream is found under the same
			// key as the path.
			set { this["EF"] = value; }
		}
		
	}
}
