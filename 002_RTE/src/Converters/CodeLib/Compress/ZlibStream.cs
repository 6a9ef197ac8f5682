/*
 * Holds the zlib header bytes CMF and FLG, the optional dictionary id and the Adler-32 value, and
 * exposes their bit fields as properties. WriteHeader fills in the FCHECK bits before writing.
 * ReadHeader rejects a header whose CMF*256+FLG is not divisible by 31, and reads a dictionary id
 * when the FDICT bit is set. Multi-byte values are read and written big-endian.
 */
using System;
using System.IO;

namespace RTE.Converters.CodeLib.Compress
{
	internal class ZlibStream
	{
		//default CINFO value is 7, 32K window.
		//CMF = 0111 1000 => CM = 8 (deflate) CINFO = 7 (32k window)
		private byte CMF;

		//FLG compression level (00 - fastest algorithm, 01 - fast algorithm, 
		//			10 - default algorithm, 11 - maximum compression), 
						
		//FDICT flag bit = 0 (no preset dictionary),
		
		//FCHECK bits ensure CMF*256 + FLG is a multiple of 31.
		private byte FLG;
	

		// FDICT 32 bits Dictionary Id
		private uint DICTID;
	
		// Compressed Data.
		private byte[] compressedData;

		// Adler32 32 bits.
		private uint ADLER32;

		public ZlibStream()
		{
		}

		public static ZlibStream DeflateStream()
		{
			ZlibStream result = new ZlibStream();
			// Example: CM 8, CINFO 7 and level 1 give CMF 0x78 and FLG 0x40 before WriteHeader
			// adds the check bits.
			result.CompressMethod = 8;
			result.CompressionInfo = 7;
			result.CompressionLevel = 1;
			
			return result;
		}

		public void ReadHeader(BinaryReader reader)
		{
			CMF = reader.ReadByte();
			FLG = reader.ReadByte();
			
			if (!CheckFlag()) 
				throw new Exception("zlib header flag illegal");

			if (HasPresetDictionary == true)
			{
				DICTID = ReadUInt32BigEndian(reader);
			}
		}

		public void ReadFooter(BinaryReader reader)
		{
			uint chksum = ReadUInt32BigEndian(reader);
			// Checksum has to be set from the decompressed data before this call; a mismatch
			// throws.
			if (chksum != ADLER32)
				throw new Exception("Adler chksum doesn't match: " + ADLER32 + " vs. " + chksum); 
		}
		
		private bool CheckFlag()
		{
			return (((CMF *256 + FLG) %31 == 0));
		}

		private void ValidateFlag()
		{
			// FCHECK is cleared first, so the remainder is taken without old check bits. Example:
			// CMF 0x78 and FLG 0x40 give 30784 with remainder 1, so FCHECK becomes 30 and FLG
			// becomes 0x5E, making 30814 = 31 × 994. A remainder of 0 yields 31, which also keeps
			// the sum divisible.
			FlagCheck = 0;
			FlagCheck = 31-(CMF *256 + FLG)%31;
		}

		private static uint ReadUInt32BigEndian(BinaryReader reader)
		{
			uint result = 0;
			for (int i=0 ; i<4 ; ++i)
			{
				// Most significant byte first: each new byte shifts the earlier ones up by 8 bits.
				result =  (uint)((result << 8) | reader.ReadByte());
			}
			return result;
		}

		private static void WriteReadUInt32BigEndian(BinaryWriter writer, uint value)
		{
			for (int i=3; i>=0; --i)
			{
				// Writes from the highest byte down to the lowest, matching ReadUInt32BigEndian.
				byte n = (byte)((value >> i*8)&255);
				writer.Write(n);
			}
		}
		
		public void WriteHeader(BinaryWriter writer)
		{
			ValidateFlag();

			writer.Write(CMF);
			writer.Write(FLG);
			
			if (HasPresetDictionary)
			{
				WriteReadUInt32BigEndian(writer, DICTID);
			}
		}

		public void WriteFooter(BinaryWriter writer)
		{
			WriteReadUInt32BigEndian(writer, ADLER32);
		}

		public int CompressMethod
		{
			get
			{
				// CM is the low four bits of CMF and CINFO the high four; each setter keeps the
				// other nibble.
				return CMF & 0xF;
			}
			set
			{
				if (value <0 || value > 15)
					throw new ArgumentOutOfRangeException("CompressMethod");

				CMF = (byte)((CMF & 0xF0) | value );
			}
		}

		public int CompressionInfo
		{
			get
			{
				return (CMF & 0xF0)>>4;
			}

			set
			{
				if (value <0 || value > 15)
					throw new ArgumentOutOfRangeException("CompressionInfo");

				CMF = (byte)((CMF & 0xF) | value << 4);
			}
		}

		public int FlagCheck
		{
			get
			{
				return (FLG & 0x1F);
			}
			set
			{
				// Keeps bits 5 to 7 of FLG and puts the value in the low five bits.
				FLG = (byte)((FLG&0xE0) | value);
			}
		}

		public bool HasPresetDictionary
		{
			get
			{
				return !((FLG&0x20)==0);
			}
			set
			{
				if (value)
					FLG = (byte)(FLG | 0x20);
				else
					FLG = (byte)(FLG & 0xDF);
			}
			
		}

		public int CompressionLevel
		{
			get
			{
				return (FLG & 0xC0)>>6;
			}
			set
			{
				// The level lives in bits 6 and 7 of FLG.
				FLG = (byte)((FLG&0x3F) | value << 6);
			}
		}

		public uint DictionaryID
		{
			get
			{
				return DICTID;
			}
			set
			{
				DICTID = value;
			}
		}

		public byte[] CompressedData
		{
			get
			{
				return compressedData;
			}
			set
			{
				compressedData = value;
			}
		}

		public uint Checksum
		{
			get
			{
				return ADLER32;
			}
			set
			{
				ADLER32 = value;
			}
		}
	}
}
