/*
 * Offers three byte-array helpers: an MD5 digest, a buffer of random bytes from the platform's
 * cryptographic generator, and RC4, which builds a 256-byte permutation from the key and XORs each
 * input byte with the next keystream byte.
 */
using System.IO;
using System.Security.Cryptography;

namespace RTE.Converters.CodeLib
{
	internal class MD5
	{
		public static byte[] MD5Array(byte[] data)
		{
			using (System.Security.Cryptography.MD5 md5 = System.Security.Cryptography.MD5.Create())
				return md5.ComputeHash(data);
		}
	}

	internal class SecretKeys
	{
		public static byte[] GenerateKey(int length)
		{
			byte[] key = new byte[length];
			using (RandomNumberGenerator rng = RandomNumberGenerator.Create())
				rng.GetBytes(key);
			return key;
		}
	}

	/// <summary>
	/// RC4 stream cipher; the same call encrypts and decrypts.
	/// </summary>
	internal class RC4
	{
		public static byte[] EncryptDecrypt(byte[] data, byte[] key)
		{
			MemoryStream output = new MemoryStream();
			EncryptDecrypt(new MemoryStream(data), output, key);
			return output.ToArray();
		}

		public static void EncryptDecrypt(Stream input, Stream output, byte[] key)
		{
			byte[] s = new byte[256];
			for (int i = 0; i < 256; i++) s[i] = (byte)i;
			// Key scheduling repeats the key cyclically through i % key.Length, so an empty key
			// throws DivideByZeroException.
			for (int i = 0, j = 0; i < 256; i++)
			{
				j = (j + s[i] + key[i % key.Length]) & 255;
				byte t = s[i]; s[i] = s[j]; s[j] = t;
			}
			// The state is rebuilt on each call, so the same key always reproduces the same
			// keystream.
			int x = 0, y = 0;
			for (int b = input.ReadByte(); b != -1; b = input.ReadByte())
			{
				x = (x + 1) & 255;
				y = (y + s[x]) & 255;
				byte t = s[x]; s[x] = s[y]; s[y] = t;
				output.WriteByte((byte)(b ^ s[(s[x] + s[y]) & 255]));
			}
		}
	}
}
