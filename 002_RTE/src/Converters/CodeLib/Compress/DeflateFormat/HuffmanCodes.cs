/*
 * Holds two Huffman trees, one for the literal/length alphabet and one for distances, and moves
 * them to and from the deflate bit format. An encoder builds the trees from symbol counts, prices
 * a block with CalculateBlockSize or CalculateDefaultBlockSize, writes the table with Encode and
 * then writes symbols with the Write methods. A decoder rebuilds the trees with Decode and reads
 * symbols back. Code lengths are run-length packed with symbols 16, 17 and 18, and are themselves
 * coded by a third tree of at most 7-bit codes. Default holds the fixed codes.
 */
using System;
using System.Collections;

namespace RTE.Converters.CodeLib.Compress.DeflateFormat
{
	internal class HuffmanCodes
	{
		public static readonly HuffmanCodes Default = CreateDefaultCodes();

		/// <summary>
		/// The order in which the 3-bit lengths of the 19 code-length symbols appear in a dynamic
		/// block header. Trailing entries of length zero in this order are left out (see
		/// CountCodeLengths).
		/// </summary>
		private static readonly int[] CodeLengthOrder = new int[] {16,17,18,0,8,7,9,6,10,5,11,4,12,3,13,2,14,1,15};

		private HuffmanTree AlphabetHuffmanCode;
		
		private HuffmanTree DistanceHuffmanCode;

		public int ReadLiteralOrLength(BitStream input)
		{
			return AlphabetHuffmanCode.ReadSymbol(input);
		}

		public int ReadDistance(BitStream input)
		{
			return DistanceHuffmanCode.ReadSymbol(input);
		}

		public static HuffmanCodes Decode(BitStream input)
		{
			// Counts are stored with offsets: 5 bits plus 257 literal/length lengths, 5 bits plus
			// 1 distance lengths, and 4 bits plus 4 code-length lengths.
			int AlphabetCodeLengthCount = input.ReadBits(5) + 257;
			int DistanceCodeLengthCount = input.ReadBits(5) + 1;
			int LengthCodeLengthCount = input.ReadBits(4) + 4;
			
			int[] CodeLengthCodeLength = new int[CodeLengthOrder.Length];
			// Each length is stored at the symbol CodeLengthOrder names. Symbols beyond the stored
			// count keep length zero.
			for (int i=0; i<LengthCodeLengthCount; i++)
			{
				int length = input.ReadBits(3);
				CodeLengthCodeLength[CodeLengthOrder[i]]=length;
			}

			HuffmanTree CodeLengthHuffmanCode = HuffmanTree.FromCodeLengths(CodeLengthCodeLength);

			// Both tables are read as one sequence, because a repeat run may cross from the
			// literal/length table into the distance table. Only the first counts of entries are
			// then copied out, so any surplus from a final repeat is dropped.
			int[] AllCodeLengths = ReadCodeLengths(input, AlphabetCodeLengthCount + DistanceCodeLengthCount, CodeLengthHuffmanCode);
			int[] AlphabetCodeLengths = new int[AlphabetCodeLengthCount];
			Array.Copy(AllCodeLengths, 0, AlphabetCodeLengths, 0, AlphabetCodeLengthCount);
			int[] DistanceCodeLengths = new int[DistanceCodeLengthCount];
			Array.Copy(AllCodeLengths, AlphabetCodeLengthCount, DistanceCodeLengths, 0, DistanceCodeLengthCount);
						
			return new HuffmanCodes(AlphabetCodeLengths, DistanceCodeLengths);
		}

		private static int[] ReadCodeLengths(	BitStream input,
												int NumberOfLengthCodes, 
												HuffmanTree CodeLengthHuffmanCode)
		{
			ArrayList codeLengthsList = new ArrayList();
			// Symbol 16 repeats the latest explicit length from 0 to 15. Zeros added by 17 or 18
			// do not change it.
			int LastCodeLength = -1;

			// The loop stops once at least NumberOfLengthCodes lengths are collected, so the last
			// repeat can overshoot.
			while (codeLengthsList.Count < NumberOfLengthCodes)
			{
				int lengthCode = CodeLengthHuffmanCode.ReadSymbol(input);
				if (lengthCode >= 0 && lengthCode <= 15)
				{					
					LastCodeLength = lengthCode;
					codeLengthsList.Add(LastCodeLength);
				}
				else if(lengthCode == 16)
				{
					// 2 bits plus 3 gives 3 to 6 copies of the previous length.
					int RepeatTimes = input.ReadBits(2) + 3;
					for (int i=0; i<RepeatTimes; i++)
					{
						codeLengthsList.Add(LastCodeLength);
					}
				}
				else if(lengthCode == 17)
				{
					// 3 bits plus 3 gives 3 to 10 zeros.
					int RepeatTimes = input.ReadBits(3) + 3;
					for (int i=0; i<RepeatTimes; i++)
					{
						codeLengthsList.Add(0);
					}
				}
				else if (lengthCode == 18)
				{
					// 7 bits plus 11 gives 11 to 138 zeros.
					int RepeatTimes = input.ReadBits(7) + 11;
					for (int i=0; i<RepeatTimes; i++)
					{
						codeLengthsList.Add(0);
					}
				}
				else
				{
					throw new Exception("Invalid code length symbol.");
				}
			}

			int[] codeLengths = new int[codeLengthsList.Count];
			for (int i=0; i<codeLengthsList.Count;++i)
			{
				codeLengths[i] = (int)codeLengthsList[i];
			}

			return codeLengths;
		}

		public HuffmanCodes(int[] alphabetCodeLengths, int[] distanceCodeLengths)
		{
			AlphabetHuffmanCode = HuffmanTree.FromCodeLengths(alphabetCodeLengths);
			DistanceHuffmanCode	= HuffmanTree.FromCodeLengths(distanceCodeLengths);
		}

		private static HuffmanCodes CreateDefaultCodes()
		{
			// Fixed deflate codes: 288 alphabet entries of length 8 for 0 to 143, 9 for 144 to
			// 255, 7 for 256 to 279 and 8 for 280 to 287, plus 32 distance entries of 5 bits each.
			int[] AlphabetCodeLengths = new int[288];
			
			int i = 0;
			for (; i<144; ++i)
				AlphabetCodeLengths[i] = 8;
			
			for (i=144; i<256; ++i)
				AlphabetCodeLengths[i] = 9;

			for (i=256; i<280 ; ++i)
				AlphabetCodeLengths[i] = 7;

			for (i=280; i<288; ++i)
				AlphabetCodeLengths[i] = 8;

			int[] DistanceCodeLengths =  new int[32];
			for (i=0; i<32; ++i)
				DistanceCodeLengths[i] = 5;

			return new HuffmanCodes(AlphabetCodeLengths, DistanceCodeLengths);
		}
		
		
		//Construct Huffman Codes from SymbolSet 
		public HuffmanCodes(MultiSetInt alphabetSet, MultiSetInt distanceSet)
		{
			// Both trees are capped at 15-bit codes, the longest that code-length symbols 0 to 15
			// can describe.
			AlphabetHuffmanCode = HuffmanTree.FromSymbolWeights(alphabetSet, 15);
			DistanceHuffmanCode = HuffmanTree.FromSymbolWeights(distanceSet, 15);
		}

		public void WriteLiteral(BitStream output, int symbol)
		{
			AlphabetHuffmanCode.WriteSymbol(output, symbol);
		}

		public void WriteLength (BitStream output, int length)
		{
			// A length is written as its alphabet code from DeflateCoding.Length, followed by
			// Offset as ExtraBits raw bits. WriteDistance does the same with the distance tree.
			SymbolCode lengthCode = DeflateCoding.Length[length];
			AlphabetHuffmanCode.WriteSymbol(output, lengthCode.Code);
			output.WriteBits(lengthCode.Offset, lengthCode.ExtraBits);
		}

		public void WriteDistance (BitStream output, int distance)
		{
			SymbolCode distanceCode = DeflateCoding.Distance[distance];
			DistanceHuffmanCode.WriteSymbol(output, distanceCode.Code);
			output.WriteBits(distanceCode.Offset, distanceCode.ExtraBits);
		}

		public void Encode (BitStream output)
		{
			// Each list holds (symbol, count) pairs. Symbols 0 to 15 are written count times; 16,
			// 17 and 18 are written once, with the count carried in extra bits.
			ArrayList AlphabetCodeItems	= EncodeCodeLengths(AlphabetHuffmanCode.CodeLengths);
			ArrayList DistanceCodeItems	= EncodeCodeLengths(DistanceHuffmanCode.CodeLengths);

			// Counts how often each code-length symbol will actually be written, so the third tree
			// matches the header emitted. Its codes are capped at 7 bits because each of its
			// lengths goes out in a 3-bit field.
			MultiSetInt codeLengthCodeCounts = new MultiSetInt();
			FillSet(codeLengthCodeCounts, AlphabetCodeItems);
			FillSet(codeLengthCodeCounts, DistanceCodeItems);
			HuffmanTree LengthCodeHuffman = HuffmanTree.FromSymbolWeights(codeLengthCodeCounts, 7);

			// HLIT and HDIST are the sizes of the trees' CodeLengths arrays, so every entry of
			// those arrays goes into the header.
			int HLIT = AlphabetHuffmanCode.CodeLengths.Length;
			int HDIST = DistanceHuffmanCode.CodeLengths.Length;
			// HCLEN leaves out trailing zero lengths, counted in CodeLengthOrder order.
			int HCLEN = CountCodeLengths(LengthCodeHuffman.CodeLengths);

			output.WriteBits((HLIT-257), 5);		// # of Literal/Length codes - 257 (257 - 286)
			output.WriteBits((HDIST-1), 5);			// # of Distance codes - 1 (1 - 32)
			output.WriteBits((HCLEN-4), 4);			// # of Code Length codes - 4 (4 - 19)

			for (int i = 0; i<HCLEN; ++i)
			{
				int length = GetCodeLength(LengthCodeHuffman.CodeLengths, i);
				output.WriteBits(length, 3);
			}

			WriteCodeLengths(output, AlphabetCodeItems, LengthCodeHuffman);
			WriteCodeLengths(output, DistanceCodeItems, LengthCodeHuffman);
		}

		public int CalculateHeaderSize()
		{
			// Measures the header by encoding it into a throwaway stream: the whole bytes times
			// eight, plus the BitStream's bitsWritten count.
			System.IO.MemoryStream dummy = new System.IO.MemoryStream();
			BitStream dummyBits = new BitStream(dummy);
			Encode(dummyBits);
									
			return (int)dummyBits.Length*8 + dummyBits.bitsWritten;
		}

		public int CalculateBlockSize()
		{
			int Header = CalculateHeaderSize();
			// The data part is each tree's weighted path length, meaning the total Huffman-code
			// bits for the counted symbols. Extra bits and the 3 block-header bits are left out
			// here and in CalculateDefaultBlockSize alike, so they do not change which size is
			// smaller.
			int Block  =	AlphabetHuffmanCode.WeightedPathLength+
				DistanceHuffmanCode.WeightedPathLength;

			return Header + Block;
		}

		public int CalculateDefaultBlockSize()
		{
			// Prices the same symbol counts with the fixed code lengths. Fixed-code blocks carry
			// no table header, so none is added.
			int totalBits = HuffmanTree.CalculateWeightedPathLength(AlphabetHuffmanCode.SymbolWeights, Default.AlphabetHuffmanCode.CodeLengths)+
							HuffmanTree.CalculateWeightedPathLength(DistanceHuffmanCode.SymbolWeights, Default.DistanceHuffmanCode.CodeLengths);
			return totalBits;
		}

		private static void WriteCodeLengths(BitStream output, ArrayList codeItems, HuffmanTree CodeLengthHuffmanCode)
		{
			foreach (Pair item in codeItems)
			{
				// Plain lengths are written once per repetition. Repeat symbols carry their count
				// minus 3, 3 or 11 in 2, 3 or 7 extra bits, mirroring ReadCodeLengths.
				if ((int)item.Left < 16)
				{
					for (int i=0; i<(int)item.Right; ++i)
					{
						CodeLengthHuffmanCode.WriteSymbol(output, (int)item.Left);
					}
				}
				else
				{
					CodeLengthHuffmanCode.WriteSymbol(output, (int)item.Left);
					switch ((int)item.Left)
					{
						case 16:
							output.WriteBits((int)item.Right-3, 2);
							break;
						case 17:
							output.WriteBits((int)item.Right-3, 3);
							break;
						case 18:
							output.WriteBits((int)item.Right-11,7);
							break;
					}
				}
			}
		}

		private static int GetCodeLength(int[] codeLengths, int index)
		{
			int CodeLengthOrderItem = CodeLengthOrder[index];
			// The code-length tree's CodeLengths can hold fewer than 19 entries; a symbol past its
			// end has length zero.
			if (CodeLengthOrderItem > codeLengths.Length-1)
				return 0;
			else
				return codeLengths[CodeLengthOrderItem];
		}

		private static int CountCodeLengths(int[] codeLengths)
		{
			int zeroLengthCount = 0;

			int CodeLengthOrderCount = CodeLengthOrder.Length;
			// Counts zero lengths from the end of CodeLengthOrder back to the first nonzero one.
			// Example: if the entries for symbols 14, 1 and 15 are zero but the entry for 2 is
			// not, the result is 19 - 3 = 16.
			for (int i=CodeLengthOrderCount-1; i>=0; i--)
			{
				int length = GetCodeLength(codeLengths, i);
				if (length == 0)
				{
					zeroLengthCount++;
				}
				else
				{
					break;
				}
			}

			return CodeLengthOrderCount - zeroLengthCount;
		}

		private static void FillSet(MultiSetInt lengthCodeSet, ArrayList codeItems)
		{
			foreach (Pair item in codeItems)
			{
				if ((int)item.Left < 16)
				{
					// Symbols 0 to 15 are written once per repetition, so they are counted Right
					// times. A repeat symbol is written once.
					lengthCodeSet.AddOccur((int)item.Left, (int)item.Right);
				}
				else
				{
					lengthCodeSet.Add((int)item.Left);
				}
			}
		}

		private static ArrayList EncodeCodeLengths(int[] codeLengths)
		{
			// Left is used as a length value and Right as the length of its run. A nonzero run
			// writes its first value plainly, since symbol 16 can only copy a length already
			// written. Example: ten 8s become (8,1), (16,6) and (16,3).
			ArrayList items = RunLengthEncoding.Analyze(codeLengths);
			ArrayList codeItems = new ArrayList();

			foreach (Pair item in items)
			{
				if ((int)item.Left == 0)
				{
					HandleRepeatedZero(codeItems, (int)item.Right);
				}
				else
				{
					codeItems.Add(new Pair((int)item.Left, 1));
					HandleRepeatedCode(codeItems, (int)item.Left, (int)item.Right-1);
				}
			}

			return codeItems;
		}

		private static void HandleRepeatedCode(ArrayList codeItems, int item, int times)
		{
			if(times == 0)
				return;
			// One or two repeats fall below symbol 16's range of 3 to 6, so they are written as
			// plain lengths.
			if(times < 3)
				codeItems.Add(new Pair(item, times));
			else if (times >= 3 && times <= 6)
				codeItems.Add(new Pair(16, times));
			else 
			{
				codeItems.Add(new Pair(16, 6));
				HandleRepeatedCode(codeItems, item, times-6);
			}
		}

		private static void HandleRepeatedZero(ArrayList codeItems, int zeroCount)
		{
			// Zero runs of 1 or 2 are written plainly, 3 to 10 use symbol 17 and 11 to 138 use
			// symbol 18. Longer runs are split into chunks of 138. Example: 140 zeros give
			// (18,138) and then (0,2).
			if (zeroCount < 3)
				codeItems.Add(new Pair(0, zeroCount));
			else if (zeroCount >= 3 && zeroCount <= 10)
				codeItems.Add(new Pair(17, zeroCount));
			else if (zeroCount >= 11 && zeroCount <= 138)
				codeItems.Add(new Pair(18, zeroCount));
			else
			{
				codeItems.Add(new Pair(18, 138));
				HandleRepeatedZero(codeItems, zeroCount-138);
			}
		}

	}

}
