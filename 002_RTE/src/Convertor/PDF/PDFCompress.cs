using System;
using System.IO;
using System.Collections;
using System.Text.RegularExpressions;
namespace RTE.Convertor.PDF
{
	/// <summary>
	/// Base class of the compress object.
	/// </summary>
	public class PDFBaseCompress
	{
		public PDFBaseCompress()
		{
			
		}
		/// <summary>
		/// Encodes the byte array with respect to the compress format.
		/// </summary>
		/// <param name="bytes">A byte array to encode.</param>
		/// <returns>An encoded byte array.</returns>
		public virtual byte[] Encode(byte[] bytes) { return null;}
		/// <summary>
		/// Decodes the byte array with respect to the compress format.
		/// </summary>
		/// <param name="bytes">A byte array to decode.</param>
		/// <returns>A decoded byte array.</returns>
		public virtual byte[] Decode(byte[] bytes) { return null;}
	}

	/// <summary>
	/// This class is used to compress and decompress the byte array using the
	/// Hexadecimal ASCII format.
	/// </summary>
	public class ASCIIHexCompress:PDFBaseCompress
	{
		public ASCIIHexCompress()
		{
		}
	}

	/// <summary>
	/// This class is used to compress and decompress the byte array using the
	/// ASCII85 format.
	/// </summary>
	public class ASCII85Compress:PDFBaseCompress
	{
		public override byte[] Encode(byte[] bytes)
		{
			String encode="";
			long num=0;
			for(int ct=0;ct<bytes.Length;ct++)
			{
				// Byte ct%4 takes base-256 place 3-ct%4, so every four bytes form one big-endian
				// 32-bit group; for example, 01 00 00 00 gives 16777216.
				num+=(long)bytes[ct]*(long)Math.Pow(256,3-ct%4);
				if(ct%4==3)
				{
					// A full group of four zero bytes is written as the single character "z"
					// instead of five digits.
					if(num==0)
						encode+="z";
					else
						encode+=Convert4to5(num,4);
					num=0;
				}
			}
			if(bytes.Length%4!=0)
			{
				// A partial final group of n bytes is written as n+1 characters.
				encode+=Convert4to5(num,bytes.Length%4);
			}
			// "~>" is the ASCII85 end-of-data marker.
			encode+="~>";
			return System.Text.Encoding.Default.GetBytes(encode);
		}

		public override byte[] Decode(byte[] bytes)
		{
			String str=System.Text.Encoding.Default.GetString(bytes);
			Regex re=new Regex(@"\s",RegexOptions.Multiline);
			str=re.Replace(str,"");
			// Whitespace is removed first, so the last two characters are taken to be the "~>"
			// marker; input must end with it.
			str=str.Substring(0,str.Length-2);
			ArrayList retVal=new ArrayList(str.Length);
			long numCount=0;int byteCount=0;
			for(int index=0;index<str.Length;index++)
			{
				// "z" stands for four zero bytes only when it appears at the start of a group.
				if(byteCount==0 && str[index]=='z')
				{
					for(int ct=0;ct<4;ct++)
						retVal.Add((byte)0);
				}
				else
				{
					// Each character minus 33 is one base-85 digit, with the most significant
					// digit first.
					numCount+=(long)((str[index]-33)*Math.Pow(85,4-byteCount));
					if(byteCount==4)
					{
						Convert5to4(numCount,5, retVal);
						numCount=0;byteCount=0;
					}
					else byteCount++;
				}
			}
			// A trailing group of byteCount characters is turned into byteCount-1 bytes.
			if(byteCount>0)
			{
				for(int ct=byteCount;ct<5;ct++)
					numCount+=(long)(84*Math.Pow(85,4-ct));
				Convert5to4(numCount, byteCount,retVal);
			}
			byte[] ret=new byte[retVal.Count];
			for(int ct=0;ct<retVal.Count;ct++)
				ret[ct]=(byte)retVal[ct];
			return ret;
		}

		/// <summary>
		/// Splits the value into four big-endian bytes and appends only the first bytecount-1 of
		/// them; the returned string is always empty.
		/// </summary>
		private String Convert5to4(long numcount,int bytecount,ArrayList result)
		{
			long num=numcount;
			byte[] byteCount=new byte[4];
			for(int count=3;count>=0;count--)
			{
				int i=(int)(num%256);
				num-=i;
				byteCount[count]=(byte)i;
				num/=256;
			}
			String str="";
			for(int i=0;i<bytecount-1;i++)
				result.Add(byteCount[i]);
			return str;
		}
		/// <summary>
		/// Produces five base-85 digits offset by 33 ('!'), most significant first, and keeps the
		/// first bytecount+1 of them.
		/// </summary>
		private String Convert4to5(long numcount,int bytecount)
		{
			long num=numcount;
			char[] numcode=new char[5];
			for(int count=4;count>=0;count--)
			{
				int i=(int)(num%85);
				num-=i;
				numcode[count]=(char)(i+33);
				num/=85;
			}
			String str="";
			for(int i=0;i<bytecount+1;i++)
				str+=numcode[i].ToString();
			return str;
		}
	}

	/// <summary>
	/// This class is used to compress and decompress the byte array using the
	/// LZW (Lempel-Ziv & Welch) format.
	/// </summary>
	public class LZWCompress:PDFBaseCompress
	{
		public LZWCompress()
		{
		}
	}

	/// <summary>
	/// This class is used to compress and decompress the byte array using the
	/// FlateDecode format.
	/// </summary>
	public class FlateCompress:PDFBaseCompress
	{
		const int BufferSize = 4096;
		/// <summary>
		/// Inflates zlib data in 4096-byte reads, and the result array is reallocated and copied on
		/// every read.
		/// </summary>
		public override byte[] Decode(byte[] bytes)
		{
			int v=0,count=0;
			MemoryStream m1=new System.IO.MemoryStream(bytes);
			m1.Position=0;
			InflaterInputStream m2=new InflaterInputStream(m1);
			byte[] buffer = new Byte[BufferSize];
			Byte[] r = new byte[0];
			while (true)
			{
				v = m2.Read(buffer,0,BufferSize);
				if(v>0)
				{
					count+=v;
					Byte[] temp = new byte[r.Length];
					r.CopyTo(temp,0);
					r=new byte[count];
					temp.CopyTo(r,0);
					// A short read copies only the v bytes that were actually filled.
					if(v<BufferSize)
					{
						for(int i=temp.Length;i<temp.Length+v;i++)
							r[i]=buffer[i-temp.Length];
					}
					else
					{
						buffer.CopyTo(r,temp.Length);
					}
				}
				else break;
			}
			return r;
		}
		public override byte[] Encode(byte[] bytes)
		{
			MemoryStream m1=new System.IO.MemoryStream();
			// The default DeflaterOutputStream writes a zlib header and trailer, which is the
			// layout FlateDecode expects.
			DeflaterOutputStream m2=new DeflaterOutputStream(m1);
			m2.Write(bytes,0,bytes.Length);
			// Finish flushes the remaining compressed data and the trailer; reading m1 before this
			// would give truncated output.
			m2.Finish();
			byte[] r=new Byte[m1.Length];
			m1.Position=0;
			m1.Read(r,0,r.Length);
			return r;
		}
	}

	/// <summary>
	/// This class is used to compress and decompress the byte array using the
	/// RunLengthDecode format.
	/// </summary>
	public class RunLengthCompress:PDFBaseCompress
	{
		public RunLengthCompress()
		{
		}
	}

	/// <summary>
	/// This class is used to compress and decompress the byte array using the
	/// CCITTFaxDecode format.
	/// </summary>
	public class CCITTFAXCompress:PDFBaseCompress
	{
		public CCITTFAXCompress()
		{
		}
	}
	/// <summary>
	/// This class is used to compress and decompress the byte array using the
	/// DCTDecode format.
	/// </summary>
	public class DCTCompress:PDFBaseCompress
	{
		public DCTCompress()
		{
		}
	}
}
