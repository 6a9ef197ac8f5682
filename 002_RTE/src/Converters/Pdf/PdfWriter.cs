/*
 * Writes PDF output as ASCII text over a stream, with raw byte writes and byte offsets measured
 * from where writing began. A static separator shared by all writers switches token spacing
 * between spaces and line breaks.
 */
using System;
using System.IO;
using System.Text;
using RTE.Converters.CodeLib;

namespace RTE.Converters.Pdf{
	public class PdfWriter : StreamWriter {
		static string separator=" ";
		
		public static System.Collections.ArrayList Messages = new System.Collections.ArrayList(); 
		
		private static bool listDictionary=false; 
		
		public static bool ListDictionary {
			get {
				return listDictionary;
			}
			set {
				listDictionary=value;
			}
		}

		/// <summary>
		/// No separate flag is stored; the mode is read back from whether the separator is a
		/// newline.
		/// </summary>
		public static bool ListContentStream {
			get {
				return separator!=" ";
			}
			set {
				if(value) {
					separator=Environment.NewLine;
				}
				else {
					separator=" ";
				}
			}
		}
		
		long startpos;
		
		public PdfWriter(string file) : this(File.Create(file)) {
		}

		public PdfWriter(Stream stream) : base(stream, Encoding.ASCII) {
			startpos=stream.Position; //PDF Header
		}

		public void Write(byte[] bytes)
		{
			// Flushes buffered text first so the raw bytes land after everything written before
			// them.
			this.Flush();
			BaseStream.Write(bytes, 0, bytes.Length);
		}

		public void Write(Stream stream)
		{
			stream.Position=0;
			this.Write(StreamHelper.ReadToEnd(stream));
		}

		public void WriteSeparator()
		{
			Write(separator);
		}

		public void WriteComment(string comment)
		{
			Write("%");
			WriteLine(comment);
		}

		public void WriteHeader(string version)
		{
			WriteLine(String.Format("%PDF-{0}", version));
		}

		public uint GetOffset()
		{
			this.Flush();
			// Offsets count from the stream position at construction, not from the stream's start.
			return (uint)(BaseStream.Position-startpos);
		}
	}
}
