using System;
using System.IO;
using System.Text;
using System.Drawing.Imaging;

namespace RTE.Converters.Pdf {
	/// <summary>
	/// Represents a PDF stream object.
	/// </summary>
	public class PdfStream : PdfDictionary {
		/// <summary>
		/// Gets or sets the content of this stream.
		/// </summary>
		public Stream Content;

		/// <summary>
		/// Gets a text writer for this stream.
		/// </summary>
		/// <value>A <see cref="PdfWriter"/> object.</value>
		public PdfWriter Writer;

		/// <summary>
		/// Gets or sets the dictionary entry for the length of the stream.
		/// </summary>
		/// <value>The length of the stream.</value>
		public int LengthEntry {
			// A missing or non-integer Length entry reads as 0 rather than failing, so callers
			// cannot tell "absent" from "empty".
			get {
				PdfInteger length = this["Length"] as PdfInteger;
				return length != null ? length.Value : 0;
			} 
			set {
				this["Length"] = new PdfInteger(value);
			}
		}
		
		/// <summary>
		/// Gets or sets the filter that was specified in the dictionary entry for this stream.
		/// </summary>
		/// <value>A valid <see cref="StreamFilter"/> value. The default is <see cref="StreamFilter.FlateDecode"/>.</value>
		/// <remarks>
		/// This property gets or sets the first specified filter in a stream that used the given filters. To get or set all
		/// filters, use the <see cref="Filters"/> property instead.
		/// </remarks>
		public StreamFilter Filter {
			get {
				PdfName name = this["Filter"] as PdfName;
				// Enum.Parse throws if the name is not a StreamFilter member. When the entry holds
				// a StreamFilters collection instead of a single name, the cast yields null and
				// FlateDecode is reported.
				return name != null ? (StreamFilter) Enum.Parse(typeof(StreamFilter), name.Name) : StreamFilter.FlateDecode;
			} 
			set {
				// Filter and Filters share the same "Filter" key, so setting one replaces whatever
				// the other stored.
				this["Filter"] = new PdfName(value.ToString());
			}
		}

		/// <summary>
		/// Gets or sets the dictionary entry for the filters used in this stream.
		/// </summary>
		/// <value>A <see cref="StreamFilters"/> collection. The default is <b>null</b>.</value>
		public StreamFilters Filters {
			get {
				return this["Filter"] as StreamFilters;
			} 
			set {
				this["Filter"] = value;
			}
		}

		/// <summary>
		/// Gets or sets the decode parameters that was specified in the dictionary entry for this stream.
		/// </summary>
		/// <value>
		/// A <see cref="PdfDictionary"/> object that contains the decoding parameters. The default is <b>null</b>.
		/// </value>
		/// <remarks>
		/// This property gets or sets the first specified decode parameters in a stream that used the given filters. To get or set all
		/// decode parameters, use the <see cref="DecodeParms"/> property instead.
		/// </remarks>
		public PdfDictionary DecodeParm {
			get {
				// DecodeParm and DecodeParms share the "DecodeParms" key; only one of the
				// dictionary or array form is visible at a time.
				return this["DecodeParms"] as PdfDictionary;
			} 
			set {
				this["DecodeParms"] = value;
			}
		}

		/// <summary>
		/// Gets or sets the dictionary entry for the decode parameters that are used in this stream.
		/// </summary>
		/// <value>
		/// A <see cref="PdfArray"/> object that contains the decoding parameters for all filters in this stream.
		/// The default is <b>null</b>.
		/// </value>
		public PdfArray DecodeParms {
			get {
				return this["DecodeParms"] as PdfArray;
			} 
			set {
				this["DecodeParms"] = value;
			}
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="PdfStream"/> class.
		/// </summary>
		public PdfStream() : base() {
			Initialize();
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="PdfStream"/> class of the specified type.
		/// </summary>
		/// <param name="type">The type of the stream.</param>
		public PdfStream(string type) : base(type) {
			Initialize();
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="PdfStream"/> class of the specified type and subtype.
		/// </summary>
		/// <param name="type">The type of the stream.</param>
		/// <param name="subtype">The subtype of the stream.</param>
		public PdfStream(string type, string subtype) : base(type, subtype) {
			Initialize();
		}

		/// <summary>
		/// Initializes the instance variables.
		/// </summary>
		private void Initialize() {
			// Every constructor starts with an empty in-memory buffer, so Length is 0 until
			// something is written.
			Content = new MemoryStream();
			CreateWriter();
		}

		/// <summary>
		/// Creates a <see cref="PdfWriter"/> instance.
		/// </summary>
		public void CreateWriter() {
			// The writer is bound to the current Content. Whenever Content is replaced, this must
			// be called again or writes go to the old stream.
			Writer = new PdfWriter(Content);
			// AutoFlush keeps Content.Length current after each write, which Length and Output
			// depend on.
			Writer.AutoFlush = true;
			needEndSeparator = true;
		}

		/// <summary>
		/// Gets the length of the content in bytes.
		/// </summary>
		/// <value>The length of the content in bytes.</value>
		public long Length {
			get {
				return Content.Length;
			} 
		}
		
		/// <summary>
		/// Writes the text to the current stream.
		/// </summary>
		/// <param name="text">The text of the PDF stream.</param>
		public void Write(string text) {
			Writer.Write(text);
		}

		/// <summary>
		/// Writes the text to the current stream.
		/// </summary>
		/// <param name="text">The text of the PDF stream.</param>
		/// <param name="encoding">The character encoding to use.</param>
		public void Write(string text, Encoding encoding) {
			// Bytes are written raw so the given encoding is kept, rather than the writer's own
			// text encoding.
			Writer.Write(encoding.GetBytes(text));
		}

		/// <summary>
		/// Writes the text and a newline to the current stream.
		/// </summary>
		/// <param name="text">The text of the PDF stream.</param>
		public void WriteLine(string text) {
			Writer.WriteLine(text);
		}

		/// <summary>
		/// Writes the content of the specified stream.
		/// </summary>
		/// <param name="stream">Another PDF stream.</param>
		public void Write(PdfStream stream) {			
			Writer.Write(stream.Content);
		}

		/// <summary>
		/// Removes all content in the stream.
		/// </summary>
		public void Clear() {
			// Position is reset before truncating so later writes start at offset 0 and leave no
			// gap.
			Content.Position = 0;
			Content.SetLength(0);
		}
		
		/// <summary>
		/// Writes the PDF content for this object to the specified <see cref="PdfWriter"/> writer.
		/// </summary>
		/// <param name="writer">The <see cref="PdfWriter"/> to write the PDF content to.</param>
		public override void Output(PdfWriter writer) {
			// Length must be stored before the dictionary is written, because the dictionary
			// output carries the Length entry. Without this, a stale or zero Length would precede
			// the data.
			LengthEntry = (int) Length;
			base.Output(writer);
			writer.WriteLine("stream");
			writer.Write(Content);
			writer.Write("endstream");
		}

		/// <summary>
		/// Encodes the stream.
		/// (experimental);
		/// </summary>
		/// <remarks>
		/// Only FlateDecode encoding is implemented and not for JPEG images.
		/// The size of the stream must also be greater than 10 bytes.
		/// </remarks>
		public void EncodeStream() {
			// Only unfiltered streams above 10 bytes are compressed. An existing filter means the
			// data is already encoded, and it would otherwise be encoded twice.
			if(this["Filter"] == null && Content.Length > 10) {
				// Content is replaced here, so Writer still points at the old stream until
				// CreateWriter is called.
				Content = FilterCoding.FlateEncode(Content);
				Filter = StreamFilter.FlateDecode;
			}
		}

		/// <summary>
		/// Gets the flate decode parameter that is used in the stream.
		/// </summary>
		private FlateDecodeParam GetDecodeParam() {
			PdfDictionary dictionary = null;
			// The single-dictionary form is preferred. With an array, only its first entry is
			// used, matching the first filter.
			if(this.DecodeParm != null) {
				dictionary = this.DecodeParm;
			} else if(this.DecodeParms != null && this.DecodeParms.Length > 0) {
				dictionary = this.DecodeParms[0] as PdfDictionary;
			}
			if(dictionary != null) {
				FlateDecodeParam param = new FlateDecodeParam();
				param.Entries = dictionary.Entries;
				return param;
			}
			return null;
		}

		/// <summary>
		/// Removes the decode param.
		/// </summary>
		private void RemoveDecodeParam() {
			if(this.DecodeParm != null) {
				this.DecodeParm = null;
			} else if(this.DecodeParms != null && this.DecodeParms.Length > 0) {
				// Dropping the first array entry keeps the remaining parameters aligned with the
				// remaining filters.
				this.DecodeParms.Items.RemoveAt(0);
			}
		}


		/// <summary>
		/// Decodes all filtered content in the stream.
		/// </summary>
		public void DecodeStream() {			
			if(this.Filters != null) {
				// Filters are removed one at a time as they are applied. If a step stops early,
				// the ones left still describe the current Content.
				while(this.Filters.Length > 0) {
					StreamFilter filter = this.Filters.Remove();
					try {
						switch(filter) {
							case StreamFilter.FlateDecode:
								// Predictor parameters are only checked for the single-dictionary
								// form. Parameters held in an array are not applied here.
								FlateDecodeParam param = null;
								if(this.DecodeParm != null) {
									param = this.GetDecodeParam();
									// Only predictor values 10 to 15 are handled. Any other value
									// goes through the catch below, leaving the filter back in the
									// list.
									if(param.Predictor < 10 || param.Predictor > 15) {
										throw new Exception("Predictor type not supported: " + param.Predictor);
									}
								}
								this.Content = FilterCoding.FlateDecode(this.Content);
								if(param != null) {
									this.Content = FilterCoding.FlateDecode(this.Content, param);
									this.RemoveDecodeParam();
								}
								break;
							case StreamFilter.ASCII85Decode:
								this.Content = FilterCoding.ASCII85Decode(this.Content);
								break;
                            case StreamFilter.LZWDecode: // not implemented
                            default:
                                // An unsupported filter is re-added and decoding stops, so the
                                // dictionary stays consistent with the partly decoded content.
                                this.Filters.Add(filter); // put the filter back on the stack
								return;
						}
					} catch(Exception ex) {
						this.Filters.Add(filter); // put the filter back on the stack
						// Failures are recorded in the shared message list instead of being thrown
						// to the caller.
						PdfWriter.Messages.Add(ex.Message);
						return; // just return
					}
				}
				// The Filter entry is cleared only after every filter has been applied
				// successfully.
				this["Filter"] = null;
			}
		}
	}

	/// <summary>
	/// Represents a PDF metadata stream.
	/// </summary>	
	public class MetadataStream : PdfStream {
		/// <summary>
		/// Initializes a new instance of the <see cref="MetadataStream"/> class.
		/// </summary>
		public MetadataStream() : base("Metadata", "XML") {
		}
	}
}
