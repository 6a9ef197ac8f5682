/*
 * Encrypts a whole PDF document with the standard password security handler at revision 3 using
 * RC4, then attaches the encryption dictionary to the trailer. The public entry points first
 * derive the owner check (O), the document key and the user check (U) through StandardSecurity, in
 * that order because the key hash includes O and U is built from the key. The document key is then
 * turned into one key per object from its number and generation. Each string and stream inside the
 * object is then encrypted in place.
 */
using System;
using System.IO;
using System.Text;
using System.Security.Cryptography;
using RTE.Converters.CodeLib;

namespace RTE.Converters.Pdf
{
    internal class GeneralEncryption
	{
		public static void EncryptDocument(PdfDocument pdfdoc, PdfSecurityOptions securityOptions)
		{
			// Normalises the options in place: a null user password becomes empty, and an empty
			// owner password becomes null, so the owner key falls back to the user password.
			if(securityOptions.UserPassword==null) {
				securityOptions.UserPassword="";
			}
			if(securityOptions.OwnerPassword=="") {
				securityOptions.OwnerPassword=null;
			}
			EncryptDocument(pdfdoc, securityOptions.UserPassword, securityOptions.OwnerPassword,
				(int)securityOptions.KeySize, (uint)securityOptions.GetUserAccessPermission());
		}

		private static byte[] PrepareKey(uint objNum, ushort objGen, byte[] key)
		{
			// Hash input is the document key followed by five bytes. The object number is written
			// as four bytes, but the generation's two bytes overwrite the fourth, leaving the low
			// three bytes of the number (on a little-endian machine).
			int arraySize=key.Length+5;
			byte[] hashArray=new byte[arraySize];

			key.CopyTo(hashArray, 0);
			BitConverter.GetBytes(objNum).CopyTo(hashArray, key.Length);
			BitConverter.GetBytes(objGen).CopyTo(hashArray, key.Length+3);
			
			HashAlgorithm md=new MD5CryptoServiceProvider();
			byte[] hash= md.ComputeHash(hashArray);
		
			// The per-object key is n+5 bytes capped at the 16-byte MD5 length. For a 40-bit key
			// (5 bytes) this gives 10 bytes, the start of the hash. For 128 bits (16 bytes)
			// arraySize is 21, so the full hash is returned.
			if(arraySize<16) {
				Array.Copy(hash, hashArray, arraySize);
				return hashArray;
			}
			return hash;
		}

		public static void EncryptDocument(PdfDocument pdfdoc, string userPwd, string ownerPwd, int keybits, uint permission)

		{
			if(pdfdoc.Trailer.Encrypt!=null) {
				throw new Exception("The pdf document is already encrypted.");
			}
			// Example: 128 bits gives keyLength 16, and 40 bits gives 5. A value like 44 fails the
			// multiple-of-8 test.
			if(keybits<40 || keybits>128 || (keybits%8)!=0) {
				throw new Exception("The length of the encryption key in bits must be "
					+ "a multiple of 8, in the range 40 to 128.");
			}
			int keyLength=keybits/8;
			int revision=3;

			byte[] fileID=pdfdoc.Trailer.FileID.OriginalID.Data;
			byte[] ownercheck=StandardSecurity.CreateOwnerCheck(userPwd, ownerPwd, keyLength, revision);
			byte[] key=StandardSecurity.CreateKey(userPwd, ownercheck, permission, fileID, true, revision, keyLength);
			byte[] usercheck=StandardSecurity.CreateUserCheck(key, fileID, revision);

			// Objects are encrypted before the encryption dictionary is added, so the O and U
			// strings stay unencrypted.
			EncryptDocument(pdfdoc, key);

			PdfStandardEncryption standardEncryption=new PdfStandardEncryption();
			standardEncryption.Filter="Standard";
			standardEncryption.Version=2;
			standardEncryption.KeyLength=keybits;
			standardEncryption.Revision=revision;
			standardEncryption.Permissions=(int)permission;
			standardEncryption["O"]=new PdfString(ownercheck);
			standardEncryption["U"]=new PdfString(usercheck);
			pdfdoc.AddPdfObject(standardEncryption);
			pdfdoc.Trailer.Encrypt=standardEncryption;
		}

		//Algorithm 1:Encryption of data using the RC4 algorithm
		private static void EncryptDocument(PdfDocument pdfdoc, byte[] key)
		{
			byte[] hashKey;
			
			// Each object gets its own RC4 key from its ID and generation, so identical content in
			// different objects encrypts differently.
			foreach(PdfObject pdfobj in pdfdoc.PdfObjects.Values) {
				hashKey=PrepareKey(pdfobj.ID, pdfobj.Generation, key);
				EncryptObject(pdfobj, hashKey);
			}
		}

		//Algorithm 1:Encryption of data using the RC4 algorithm
		private static void EncryptObject(PdfObject pdfobj, byte[] pkey)
		{
			if(pdfobj is PdfString) {
				PdfString strObj = pdfobj as PdfString;
				byte[] bytes=RC4.EncryptDecrypt(strObj.Data, pkey);
				strObj.Data=bytes;
			}
			else if(pdfobj is PdfDictionary) {
				PdfDictionary dict = pdfobj as PdfDictionary;
				foreach (object obj in dict.Entries.Values) {
					PdfObject entryobj=(PdfObject)obj;
					// Indirect entries are skipped, so only values stored directly inside this
					// object are encrypted with its key.
					if(!entryobj.IsIndirect) {
						EncryptObject(entryobj, pkey);
					}
				}
				
				if(pdfobj is PdfStream) {
					PdfStream streamObj=pdfobj as PdfStream;
					// Stream content is read from position 0 and written RC4-encrypted into a new
					// MemoryStream, which replaces the old content.
					MemoryStream stream = new MemoryStream((int)streamObj.Content.Length);
					streamObj.Content.Position=0;
					RC4.EncryptDecrypt(streamObj.Content, stream, pkey);
					streamObj.Content=stream;
				}
			}
			else if(pdfobj is PdfArray) {
				PdfArray array = pdfobj as PdfArray;
				foreach (object obj in array.Items) {
					PdfObject entryobj=(PdfObject)obj;
					if(!entryobj.IsIndirect) {
						EncryptObject(entryobj, pkey);
					}
				}
			}
		}
	}
}
