namespace RTE.Converters.CodeLib.Compress
{
	internal class DeflateHuffmanCoding
	{
		/// <summary>
		/// This algorithm assigns Huffman codes to symbols according to their code lengths.
		/// The result is same as DEFLATE standard.
		/// </summary>
		public static int[] AssignCodes(int[] codeLengths)
		{
			int maximumBitLength = Algorithm.MaximumArray(codeLengths);

			// Count the number of codes for each code length
			int[] lookupTable = new int[maximumBitLength + 1];
			for (int i = 0; i < codeLengths.Length; i++)
			{
				int codeLength = codeLengths[i];
				if (codeLength > 0)
					lookupTable[codeLength]++;
			}

			// Find the numerical value of the smallest code for each code length
			int[] nextCode = new int[maximumBitLength + 1];

			int code = 0;
			// No code has length 0, so this slot is zeroed to keep symbols with length 0 from
			// shifting the first real code.
			lookupTable[0] = 0;
			for (int bits = 1; bits <= maximumBitLength; bits++)
			{
				int preCount = lookupTable[bits - 1];
				// Each length starts just past the codes of the previous length, doubled. Example:
				// lengths {2,1,3,3} give counts [0,1,1,2]; next codes are 1:0, 2:2, 3:6, so the
				// codes are 10, 0, 110, 111.
				code = (code + preCount) << 1;
				nextCode[bits] = code;
			}

			// Assign numerical values to all codes
			int[] codes = new int[codeLengths.Length];
			for (int i = 0; i < codes.Length; i++)
			{
				// The variable is reused here as the length of symbol i.
				maximumBitLength = codeLengths[i];
				if (maximumBitLength == 0) continue;
				codes[i] = nextCode[maximumBitLength];
				// Symbols with the same length get consecutive codes in symbol order, which keeps
				// the result canonical.
				nextCode[maximumBitLength]++;
			}

			return codes;
		}
	}
}
