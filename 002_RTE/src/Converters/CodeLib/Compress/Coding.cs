using System;
using System.Collections;
using System.IO;

namespace RTE.Converters.CodeLib.Compress
{
	internal class Adler32
	{
		/// <summary>
		/// Adler-32 of count bytes of the stream from position; the stream position is kept.
		/// </summary>
		public static uint Compute(Stream stream, long position, int count)
		{
			long saved = stream.Position;
			stream.Position = position;
			uint s1 = 1, s2 = 0;
			for (int i = 0; i < count; i++)
			{
				int b = stream.ReadByte();
				if (b == -1) break;
				s1 = (s1 + (uint)b) % 65521;
				s2 = (s2 + s1) % 65521;
			}
			stream.Position = saved;
			return s2 << 16 | s1;
		}
	}

	/// <summary>
	/// Reverses the order of the bits in each byte.
	/// </summary>
	internal class BitOrder
	{
		public static MemoryStream Reverse(Stream input)
		{
			MemoryStream output = new MemoryStream();
			Reverse(input, output);
			output.Position = 0;
			return output;
		}

		public static void Reverse(Stream input, Stream output)
		{
			for (int b = input.ReadByte(); b != -1; b = input.ReadByte())
			{
				int r = 0;
				for (int i = 0; i < 8; i++)
					r |= ((b >> i) & 1) << (7 - i);
				output.WriteByte((byte)r);
			}
		}
	}

	internal class Bits
	{
		public static ushort Not(ushort value)
		{
			return (ushort)~value;
		}
	}

	/// <summary>
	/// The length and distance codes of deflate (RFC 1951, 3.2.5).
	/// </summary>
	internal class DeflateCoding
	{
		public static readonly SymbolCoding Length = new SymbolCoding(257,
			new int[] { 3, 4, 5, 6, 7, 8, 9, 10, 11, 13, 15, 17, 19, 23, 27, 31, 35, 43, 51, 59, 67, 83, 99, 115, 131, 163, 195, 227, 258 },
			new int[] { 0, 0, 0, 0, 0, 0, 0, 0, 1, 1, 1, 1, 2, 2, 2, 2, 3, 3, 3, 3, 4, 4, 4, 4, 5, 5, 5, 5, 0 });

		public static readonly SymbolCoding Distance = new SymbolCoding(0,
			new int[] { 1, 2, 3, 4, 5, 7, 9, 13, 17, 25, 33, 49, 65, 97, 129, 193, 257, 385, 513, 769, 1025, 1537, 2049, 3073, 4097, 6145, 8193, 12289, 16385, 24577 },
			new int[] { 0, 0, 0, 0, 1, 1, 2, 2, 3, 3, 4, 4, 5, 5, 6, 6, 7, 7, 8, 8, 9, 9, 10, 10, 11, 11, 12, 12, 13, 13 });
	}

	/// <summary>
	/// Codes firstCode, firstCode+1, ... each stand for the values from their base on, told apart
	/// by their extra bits.
	/// </summary>
	internal class SymbolCoding
	{
		private readonly int firstCode;
		private readonly int[] bases;
		private readonly int[] extraBits;

		public SymbolCoding(int firstCode, int[] bases, int[] extraBits)
		{
			this.firstCode = firstCode;
			this.bases = bases;
			this.extraBits = extraBits;
		}

		public SymbolCode this[int value]
		{
			get
			{
				int i = bases.Length - 1;
				while (i > 0 && bases[i] > value) i--;
				SymbolCode code;
				code.Code = firstCode + i;
				code.Base = bases[i];
				code.Offset = value - bases[i];
				code.ExtraBits = extraBits[i];
				return code;
			}
		}

		public int GetSymbolBase(int code)
		{
			return bases[Index(code)];
		}

		public int GetSymbolExtrabits(int code)
		{
			return extraBits[Index(code)];
		}

		private int Index(int code)
		{
			if (code < firstCode || code - firstCode >= bases.Length)
				throw new Exception("Invalid symbol " + code);
			return code - firstCode;
		}
	}

	/// <summary>
	/// Counts how often each int was added; Count and Items are about the distinct values.
	/// </summary>
	internal class MultiSetInt
	{
		private readonly Hashtable counts = new Hashtable();

		public void Add(int value)
		{
			AddOccur(value, 1);
		}

		public void AddOccur(int value, int times)
		{
			counts[value] = GetOccur(value) + times;
		}

		public int GetOccur(int value)
		{
			object count = counts[value];
			return count == null ? 0 : (int)count;
		}

		public bool Contains(int value)
		{
			return counts.ContainsKey(value);
		}

		public void Clear()
		{
			counts.Clear();
		}

		public int Count
		{
			get { return counts.Count; }
		}

		public IEnumerable Items
		{
			get { return counts.Keys; }
		}
	}
}
