namespace RTE.Converters.Pdf
{
	/// <summary>
    /// Class that represents file stream object containing the data of the embedded file
	/// </summary>
    class EmbededFileStream : PdfStream
	{
		/// <summary>
		/// Subtype has to be a MIME type written as a PDF name. Params is the EmbeddedFileParameter
		/// dictionary.
		/// </summary>
		public EmbededFileStream() : base("EmbeddedFile") { }
		/// <summary>
        /// The subtype of the file stream object, which should be a valid MIME media type.
		/// </summary>
		public string Subtype
		{
			get
			{
				PdfName value = this["Subtype"] as PdfName;
				if (value != null)
					return value.Value;
				else
					return string.Empty;
			}
            // The value is turned into a name, so it must be a valid MIME type string.
            set{ this["Subtype"] = new PdfName(value); }
		}
		/// <summary>
        /// A dictionary containing parameters for the file data stream. The Params dictionary contains additional file-specific information.
		/// </summary>
		public EmbeddedFileParameter Params
		{
            get { return this["Params"] as EmbeddedFileParameter; }
			set{ this["Params"] = value; }
		}
		
	}
}
