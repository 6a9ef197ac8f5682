using System;
using System.IO;
using System.Text;

namespace RTE.Converters.CodeLib
{
	/// <summary>
	/// Pure C#-implementation of ASCII85 encode and decode functions
	/// </summary>
	internal class ASCII85
	{
		/// <summary>
		/// The maximum length of a line of ASCII85-encoded data.
		/// Change this to suite your needs.
		/// </summary>
		public static int LineLength = 75;

		/// <summary>
		/// Encodes a byte-array to ASCII85.
		/// </summary>
		/// <param name="data">An array which contains the data to be encoded.</param>
		/// <returns>The string containing the encoded code.</returns>
		public static string Encode(byte[] data)
		{
			MemoryStream inp = new MemoryStream(data);
			MemoryStream outp = new MemoryStream();
			Encode(inp,outp);
			// Rewind so the reader starts at the encoded text.
			outp.Position=0;
			StreamReader r = new StreamReader(outp,Encoding.ASCII);
			return r.ReadToEnd();
		}
		
		/// <summary>
		/// Decodes an ASCII85-string to a byte array.
		/// </summary>
		/// <param name="code">The string containing the encoded data.</param>
		/// <returns>A byte-array containing the decoded data.</returns>
		public static byte[] Decode(string code)
		{
			MemoryStream inp = new MemoryStream(Encoding.ASCII.GetBytes(code));
			MemoryStream outp = new MemoryStream();
			Decode(inp,outp);
			return outp.ToArray();
		}

		/// <summary>
		/// Encodes the contents of a stream, and writes the encoded data to another stream.
		/// </summary>
		/// <param name="input">The input stream which contains the data. The data is read from the current position.</param>
		/// <param name="output">The output stream. The encoded data is written here.</param>
		public static void Encode(Stream input, Stream output)
		{
			StreamWriter sw = new StreamWriter(output,Encoding.ASCII);
			uint tuple = 0;
			int bytes = 0;
			int chars = 0;
		
			//per 32bit word
			for(int data = input.ReadByte(); data!=-1; data=input.ReadByte())
			{
				// Bytes fill the word from the high end, so the first byte read is the most
				// significant.
				tuple |= (uint)(data << 24 - (bytes*8));
				bytes++;
				if(bytes==4)
				{
					// Only full zero groups become 'z'. A zero tail is written as digits.
					if(tuple==0)
					{
						sw.Write('z');
						chars++;
					}
					else
					{
						sw.Write(Encode(tuple));
						chars += 5;
					}
					tuple=0;
					bytes=0;
				}
				// The count only grows when a group is written, so a line can run up to four
				// characters past LineLength.
				if(chars >= LineLength)
				{
					sw.WriteLine();
					chars=0;
				}
			}
		
			if(bytes>0)
				sw.Write(Encode(tuple),0,bytes+1);
			sw.Write("~>");
			sw.Flush();
		}

		private static uint[] pow85 = {85*85*85*85, 85*85*85, 85*85, 85, 1};
		private static char[] Encode(uint word)
		{
			char[] chars = new char[5];
			for(int i=chars.Length-1 ; i>=0 ; i--)
			{
				// Digits come out least significant first, so they fill the array from the end.
				// Adding 33 maps 0..84 to '!'..'u'.
				chars[i] = (char)((word % 85) + 33);
				word /= 85;
			}
			return chars;
		}

		/// <summary>
		/// Decodes the contents of a stream, and writes the decoded data to another stream.
		/// </summary>
		/// <param name="input">The input stream which contains the data. The data is read from the current position.</param>
		/// <param name="output">The output stream. The decoded data is written here.</param>
		public static void Decode(Stream input, Stream output)
		{
			BinaryWriter bw = new BinaryWriter(output);
			uint tuple=0;
			int count=0;
		
			for(int data = input.ReadByte(); data!=-1; data=input.ReadByte())
			{
				if(data=='z')
				{
					// 'z' stands for four zero bytes and is valid only between groups.
					if(count!=0)
						throw new Exception("A z character occurs in the middle of a group.");
					else
						bw.Write((uint)0);
				}
				else if(data>=33 && data<=117)
				{
					tuple += (uint)((data-33)*pow85[count]);
					count++;
					if(count==5)
					{
						bw.Write(Word2Bytes(tuple));
						tuple=0;
						count=0;
					}
				}
				else if(data==126)
				{
					// The first '~' ends decoding. The following '>' and anything after it are not
					// read.
					break;	//eof
				}
				else if(data!=13 && data!=10 && data!=9 && data!=11 && data!=12 && data!=0 && data!=0x20)
					throw new Exception("Invalid character in ASCII85Decode:" + data);
			}

			if(count > 0)
			{
				count--;
				// Rounds the truncated value up so the kept bytes match what was encoded. n
				// leftover characters give n-1 bytes, e.g. 3 characters give 2 bytes.
				tuple += pow85[count];
				bw.Write(Word2Bytes(tuple),0,count);
			}
			
			bw.Flush();
		}

		private static byte[] Word2Bytes(uint word)
		{
			byte[] bytes = new byte[4];
			bytes[0]=(byte)((word & 0xFF000000)>>24);
			bytes[1]=(byte)((word & 0x00FF0000)>>16);
			bytes[2]=(byte)((word & 0x0000FF00)>>8);
			bytes[3]=(byte)(word & 0x000000FF);
			return bytes;
		}
	}
}
