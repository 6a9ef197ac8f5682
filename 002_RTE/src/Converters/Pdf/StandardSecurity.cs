/*
 * Computes the values of the PDF standard security handler at revisions 2 and 3: padded passwords,
 * the owner check O, the MD5-based document key and the user check U. CreateKey and the two
 * Create…Check methods serve encryption. The public ComputeKey authenticates a password for
 * decryption. It tries the password as the user password, then recovers the padded user password
 * from O by treating it as the owner password. All RC4 work goes through RC4.EncryptDecrypt, which
 * is applied the same way to encrypt and to decrypt.
 */
using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;

using RTE.Converters.CodeLib;

namespace RTE.Converters.Pdf
{
	//Algorithm 2:Computing an encryption key  (page '122 PDF Reference')
	internal class StandardSecurity {
		/// <summary>
		/// Returns the key only if its recomputed U matches usercheck; otherwise it throws once
		/// both interpretations of the password fail.
		/// </summary>
		public static byte[] ComputeKey(string password, byte[] usercheck, byte[] ownercheck, uint permission, byte[] fileID, bool encryptMetadata, int revision, int keyLength)
		{
			byte[] passwordBytes=PadPassword(password);
			byte[] key=ComputeKey(passwordBytes, ownercheck, permission, fileID, encryptMetadata, revision, keyLength);
			if(!CheckPassword(usercheck, key, fileID, revision)) { //try password as the owner password
				passwordBytes=ComputeUserPasswordFromOwnerPassword(ownercheck, password, keyLength, revision);
				key=ComputeKey(passwordBytes, ownercheck, permission, fileID, encryptMetadata, revision, keyLength);
				if(!CheckPassword(usercheck, key, fileID, revision)) {
					throw new Exception("password is invalid.");
				}
			}
			return key;
		}
		public static byte[] CreateKey(string password, byte[] ownercheck, uint permission, byte[] fileID, bool encryptMetadata, int revision, int keyLength)
		{
			byte[] passwordBytes=PadPassword(password);
			byte[] key=ComputeKey(passwordBytes, ownercheck, permission, fileID, encryptMetadata, revision, keyLength);
			return key;
		}

		//Algorithm 2:Computing an encryption key  (page '122 PDF Reference')
		private static byte[] ComputeKey(byte[] passwordBytes, byte[] ownercheckBytes, uint permission, byte[] fileID, bool encryptMetadata, int revision, int keyLength)
		{
			// Hash input order: 32-byte padded password, O, 4-byte permission value, file ID, and
			// four 0xFF bytes only when metadata is left unencrypted.
			MemoryStream stream=new MemoryStream();
			BinaryWriter writer=new BinaryWriter(stream);
			writer.Write(passwordBytes);
			writer.Write(ownercheckBytes);
			byte[] permissionBytes=BitConverter.GetBytes(permission);
			writer.Write(permissionBytes);
			writer.Write(fileID);
			if(!encryptMetadata) {
				writer.Write(UInt32.MaxValue);
			}
			writer.Flush();
			stream.Position=0;
			
			HashAlgorithm md5=new MD5CryptoServiceProvider();
			byte[] hash=md5.ComputeHash(stream);

			if(revision>=3) {
				// At revision 3 the hash is rehashed 50 times, each time over only its first
				// keyLength bytes.
				for(int i=0; i<50; i++) {
					hash=md5.ComputeHash(hash, 0, keyLength);
				}
			}
			return CreateKey(hash, keyLength);
		}
		private static byte[] CreateKey(byte[] hash, int keyLength)
		{
			// Truncates the 16-byte hash to keyLength bytes; a 16-byte key reuses the hash array
			// itself.
			if(keyLength==hash.Length) {
				return hash;
			} 
			byte[] key=new byte[keyLength];
			Array.Copy(hash, key, keyLength);
			return key;
		}
		
		private static byte[] PaddingBytes = {0x28, 0xBF, 0x4E, 0x5E, 0x4E, 0x75, 0x8A, 0x41, 0x64,
			0x00, 0x4E, 0x56, 0xFF, 0xFA, 0x01, 0x08, 0x2E, 0x2E, 0x00, 0xB6, 0xD0, 0x68, 0x3E,
			0x80, 0x2F, 0x0C, 0xA9, 0xFE, 0x64, 0x53, 0x69, 0x7A};
	
		private static byte[] PadPassword(string password)
		{
			byte[] paddedPassword=new byte[32];
			byte[] passwordBytes=Encoding.ASCII.GetBytes(password);
			int length=passwordBytes.Length;
			
			// Example: "abc" gives its 3 bytes followed by the first 29 padding bytes. A password
			// of 32 or more bytes is cut to 32.
			if(length>=32) {
				Array.Copy(passwordBytes, paddedPassword, 32);
			}
			else {
				Array.Copy(passwordBytes, paddedPassword, length);
				Array.Copy(StandardSecurity.PaddingBytes, 0, paddedPassword, length, 32-length);
			}
			return paddedPassword;
		}
		
		//Algorithm 3:Computing the encryption dictionary's O (owner password) value
		public static byte[] CreateOwnerCheck(string userpassword, string ownerpassword, int keyLength, int revision)
		{
			byte[] ownerkey=ComputeOwnerKey(userpassword, ownerpassword, keyLength, revision);
			byte[] ownercheck=RC4.EncryptDecrypt(PadPassword(userpassword), ownerkey);

			// After the first RC4 pass, revision 3 adds 19 more passes, each with the owner key
			// XORed by the pass number 1 to 19.
			if(revision>=3) {
				for(int i=1; i<=19; i++) {
					byte[] key=XOR(ownerkey, i);
					ownercheck=RC4.EncryptDecrypt(ownercheck, key);
				}
			}
			return ownercheck;
		}
		
		private static byte[] ComputeOwnerKey(string userpassword, string ownerpassword, int keyLength, int revision)
		{
			//Algorithm 3.1 step 4
			byte[] passwordBytes=PadPassword(ownerpassword!=null?ownerpassword:userpassword);
			
			HashAlgorithm md5=new MD5CryptoServiceProvider();
			byte[] hash=md5.ComputeHash(passwordBytes);
			
			// Unlike ComputeKey, each of the 50 rounds rehashes the full 16-byte hash, and
			// truncation happens only at the end.
			if(revision>=3) {
				//Algorithm 3.1 step 7
				for(int i=0; i<50; i++) {
					hash=md5.ComputeHash(hash);
				}
			}
			//Algorithm 3.1 step 8
			return CreateKey(hash, keyLength);
		}
		
		// Algorithm 5:Computing the encryption dictionary's U (user password) value (Security Handlers of revision 3)
		// Algorithm 3.5: changed in pdf 1.7 extension 3. 
		public static byte[] CreateUserCheck(byte[] key, byte[] fileID, int revision)
		{
			if(revision==2){ 
				//If the revision is 2, step (b) to (f) is used.
				return RC4.EncryptDecrypt(PaddingBytes, key);
			}
			//If the revision is 3, step (a) to (g) is used.
			byte[] userPassword=new byte[PaddingBytes.Length+fileID.Length];
			PaddingBytes.CopyTo(userPassword, 0);
			fileID.CopyTo(userPassword, PaddingBytes.Length);

			HashAlgorithm md5=new MD5CryptoServiceProvider();
			byte[] ucheck=md5.ComputeHash(userPassword);
			
			ucheck=RC4.EncryptDecrypt(ucheck, key);
			
			for(int i=1; i<=19; i++) {
				byte[] bytes=XOR(key, i);
				ucheck=RC4.EncryptDecrypt(ucheck, bytes);
			}
			// U is 32 bytes: 16 computed bytes then 16 random bytes. This is why CheckPassword
			// compares only the first 16 bytes at revision 3.
			byte[] used=new byte[32];
			ucheck.CopyTo(used, 0);
			SecretKeys.GenerateKey(16).CopyTo(used, 16); //generate arbitrary padding value
			return used;
		}
		
		private static byte[] XOR(byte[] key, int n)
		{
			byte[] bytes = new byte[key.Length];
			for (int i=0; i< key.Length; i++) {
				// n never exceeds 19 here, so XOR changes only the low bits of each key byte.
				bytes[i]=(byte)(key[i] ^ n);
			}
			return bytes;
		}

		// Algorithm 6: Authenticating the user password
		private static bool CheckPassword(byte[] usercheck, byte[] key, byte[] fileID, int revision)
		{
			byte[] ucheck=CreateUserCheck(key, fileID, revision);
			if(revision==2){ 
				return Algorithm.ArrayEqual(usercheck, ucheck, 32);
			}
			return Algorithm.ArrayEqual(usercheck, ucheck, 16);
		}

		//Algorithm 7: Authenticating the owner password (Security Handlers of revision 3)
		//Will user password return from OwnerPassword
		private static byte[] ComputeUserPasswordFromOwnerPassword(byte[] ownercheck, string ownerpassword, int keyLength, int revision)
		{
			// The empty user password is unused unless ownerpassword is null, since
			// ComputeOwnerKey prefers the owner password.
			byte[] key=ComputeOwnerKey("", ownerpassword, keyLength, revision);
			//Algorithm 3.7 step 3.A
			byte[] userpassword=ownercheck;
			if(revision==2) {
				userpassword=RC4.EncryptDecrypt(ownercheck, key);
			}
			else { //Algorithm 3.7 step 3.B
				// Undoes CreateOwnerCheck's passes in reverse order, from 19 down to 0, where XOR
				// with 0 is the plain key. The result is the padded user password, passed to the
				// private ComputeKey as bytes.
				for(int i=19; i>=0; i--) {
					byte[] newkey=XOR(key, i);
					userpassword=RC4.EncryptDecrypt(userpassword, newkey);
				}
			}
			return userpassword;
		}
	}
}
