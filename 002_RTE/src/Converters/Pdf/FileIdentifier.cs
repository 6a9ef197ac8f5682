using System;
using System.IO;
using System.Security.Cryptography;

namespace RTE.Converters.Pdf
{
	/// <summary>
	/// File identifier. A PDF array. See PDF Reference for more detail.
	/// </summary>
	public class FileIdentifier:PdfArray
	{
		public FileIdentifier(byte[] originalID,byte[] updatedID)
		{
			Items.Add(new PdfHexString(originalID));
			Items.Add(new PdfHexString(updatedID));
		}

		/// <summary>
		/// Create a new identifer based on the data provided.
		/// </summary>
		/// <param name="trailer"></param>
		public static FileIdentifier Create(PdfTrailer trailer)
		{			
			MemoryStream stream=new MemoryStream();
			BinaryWriter  writer=new BinaryWriter(stream);

			// The current time ticks make two runs over identical input produce different hashes.
			writer.Write(DateTime.Now.Ticks);
			writer.Write(trailer.Size);
			writer.Write(trailer.XrefOffset);
			// Flush before the PdfWriter appends to the same stream, so the bytes are not
			// interleaved.
			writer.Flush();
			if (trailer.DocumentInfo!=null)
			{
				PdfWriter pdfWriter=new PdfWriter(stream);
				trailer.DocumentInfo.Output(pdfWriter);
				pdfWriter.Flush();
			}
			// Rewind the stream so the hash covers everything written.
			stream.Position=0;
			
			MD5 md5=new MD5CryptoServiceProvider();
			byte[] firstID=md5.ComputeHash(stream);
			// A new file uses the same value for both the original and the updated ID.
			return new FileIdentifier(firstID,firstID);
		}

		/// <summary>
		/// Create a File Identifier that will be used when writing a new identifier.
		/// </summary>
		/// <returns></returns>
		public static FileIdentifier Create()
		{
			byte[] id=Guid.NewGuid().ToByteArray();
			return new FileIdentifier(id,id);
		}

		/// <summary>
		/// Update the updated file identifier. And should keep orginal file identifier unchanged.
		/// </summary>
		public void Update()
		{
			// Only the second element changes; the original ID stays as it was.
			byte[] updatedId=Guid.NewGuid().ToByteArray();
			UpdatedID=new PdfHexString(updatedId);
		}


		/// <summary>
		/// Original FieldID
		/// </summary>
		public PdfHexString OriginalID
		{
			get
			{
				return Items[0] as PdfHexString;
			}
			set
			{
				Items[0]=value;
			}
		}

		/// <summary>
		/// Updated FieldID
		/// </summary>
		public PdfHexString UpdatedID
		{
			get
			{
				return Items[1] as PdfHexString;
			}
			set
			{
				Items[1]=value;
			}
		}
	}
}
