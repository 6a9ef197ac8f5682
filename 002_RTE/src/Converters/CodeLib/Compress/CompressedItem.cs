/*
 * Item types for LZ77 output: a literal byte, or a back-reference of Length bytes found Distance
 * bytes earlier, plus a group that lists items with an IsFinal flag.
 */
using System.Collections;

namespace RTE.Converters.CodeLib.Compress
{
	internal abstract class CompressedItem
	{
		protected CompressedItem()
		{
		}
	}

	internal class LiteralByte : CompressedItem
	{
		public byte Value;

		public LiteralByte(byte value)
		{
			this.Value = value;
		}
	}

	internal class LengthDistancePair : CompressedItem
	{
		public int Length;
		public int Distance;

		public LengthDistancePair(int length, int distance)
		{
			this.Length = length;
			this.Distance = distance;
		}
	}

	internal class CompressedItemGroup
	{
		public bool IsFinal;
		public ArrayList Items = new ArrayList();
	}
}
