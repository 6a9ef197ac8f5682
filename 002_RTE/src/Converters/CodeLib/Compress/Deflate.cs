/*
 * Compresses and decompresses raw deflate streams through a BitStream. Compress pulls literal and
 * length/distance items from Compressor.AnalyzeItems and tallies the symbol codes they will need.
 * Every 200 items it checks an estimated cost per item to decide when to close a block. Each
 * closed group is written with whichever of the fixed or dynamic Huffman codes comes out smaller,
 * and the last group carries the final-block flag. Decompress reads blocks until it has handled
 * one marked final, expanding stored, fixed-coded and dynamic-coded blocks, and resolves
 * back-references against bytes already written to the output BitStream.
 */
using System;
using System.IO;
using RTE.Converters.CodeLib.Compress.DeflateFormat;

namespace RTE.Converters.CodeLib.Compress
{
	internal class Deflate
	{
		public Deflate()
		{
		}

		/// <summary>
		/// Wraps the array in memory streams and compresses with CompressionOption.Smaller through
		/// the stream overloads.
		/// </summary>
		public static byte[] Compress(byte[] data)
		{
			MemoryStream input = new MemoryStream(data);
			MemoryStream output= new MemoryStream();
			Compress(input, output);
			return output.ToArray();
		}

		public static void Compress(Stream input, Stream output)
		{
			Compress(input, output, CompressionOption.Smaller);
		}

		public static void Compress(Stream input, Stream output, CompressionOption option)
		{
			// All blocks share this one BitStream, so each block starts right after the previous
			// one's last bit, with no byte padding between them. Only the Flush at the end
			// completes the output.
			BitStream bs = new BitStream(output);
			
			CompressedItemGroup itemGroup = new CompressedItemGroup();
		
			// Symbol counts for the current group: literal bytes and length codes go into the
			// alphabet set, distance codes into the distance set. Encode builds its Huffman trees
			// from these counts.
			MultiSetInt alphabetItemCodes = new MultiSetInt();
			MultiSetInt distanceItemCodes = new MultiSetInt();

			// previousCompressRatio starts at 8.0 and restarts from it after each flushed block,
			// so the first estimate of a group is compared against that value.
			float previousCompressRatio = 8.0F;
			bool detectedCompressBadly = false;
			bool firstDetectedBadly = true;
			foreach (CompressedItem item in Compressor.AnalyzeItems(input, option))
			{
				itemGroup.Items.Add(item);

				if(item is LiteralByte)
					alphabetItemCodes.Add(((LiteralByte)item).Value);
				else if (item is LengthDistancePair)
				{
					LengthDistancePair ldPair = item as LengthDistancePair;

					alphabetItemCodes.Add(DeflateCoding.Length[ldPair.Length].Code);
					distanceItemCodes.Add(DeflateCoding.Distance[ldPair.Distance].Code);
				}
				
				// estimate whether compressing well need to calculate size, it's slow process.
				if (itemGroup.Items.Count % 200 == 0)
				{
					// A group is flushed only after the ratio falls, rises, falls again and rises
					// again; the first rise after a fall only clears both flags. Example: 3.1 sets
					// detection because it is below 8.0, 2.9 changes nothing, 3.0 uses up the
					// first warning, 2.8 sets detection again, and 3.2 encodes the group and
					// starts a new one.
					float count = itemGroup.Items.Count;
					float compressRatio = EstimateCompressRatio(alphabetItemCodes, count);

					if(compressRatio > previousCompressRatio && detectedCompressBadly == true)
					{
						if (firstDetectedBadly == false)
						{
							// EOB has to be counted before the trees are built, because
							// WriteBlockContent ends every block with code 256.
							alphabetItemCodes.Add(256); // add EOB code.
							Encode(itemGroup, alphabetItemCodes, distanceItemCodes, bs);
							itemGroup.Items.Clear();
							alphabetItemCodes.Clear();
							distanceItemCodes.Clear();

							// After a flush previousCompressRatio becomes 8.0, and detection
							// cannot be set again on this same pass, because 8.0 is not below the
							// previous ratio.
							compressRatio = 8.0F;
							
							detectedCompressBadly = false;
							firstDetectedBadly = true;
						}
						else
						{
							detectedCompressBadly = false;
							firstDetectedBadly = false;
						}
					}
			
					if(compressRatio < previousCompressRatio && detectedCompressBadly == false)
						detectedCompressBadly = true;
					
					previousCompressRatio = compressRatio;
				}
			}
			// The remaining items form the final block, which is written unconditionally and may
			// hold no items. The stream therefore always ends with a block whose final flag is
			// set.
			alphabetItemCodes.Add(256); // add EOB
			itemGroup.IsFinal = true;
			Encode(itemGroup, alphabetItemCodes, distanceItemCodes, bs);
			
			bs.Flush();
		}

		private static void Encode(CompressedItemGroup group, MultiSetInt alphabetSet, MultiSetInt distanceSet, BitStream output)
		{
			// Both sizes are worked out from the same symbol counts. On a tie the fixed codes win,
			// since they need no code-table header.
			HuffmanCodes huffmanCodes = new HuffmanCodes(alphabetSet, distanceSet);
			int dynamicBlockSize =  huffmanCodes.CalculateBlockSize();
			int defaultBlockSize =  huffmanCodes.CalculateDefaultBlockSize();

			if (dynamicBlockSize >= defaultBlockSize)
				WriteDefaultCodedBlock(group, output);
			else
				WriteDynamicCodedBlock(group, output, huffmanCodes);
		}

		private static float EstimateCompressRatio(MultiSetInt alphabetSet, float count)
		{
			// Cost estimate: the weighted path length of an alphabet tree capped at 15-bit codes,
			// plus seven times alphabetSet.Count. The sum is divided by the number of items seen
			// and rounded to two decimals. Distance codes do not enter the estimate.
			HuffmanTree alphabetCodeTree = HuffmanTree.FromSymbolWeights(alphabetSet, 15);
			int b = alphabetCodeTree.WeightedPathLength;
			float compressRatio = (float)(Math.Round((b + alphabetSet.Count*7)/count,2));

			return compressRatio;
		}

		/// <summary>
		/// Builds its own symbol counts from the group. A group with no length/distance pairs gets
		/// the fixed codes without any size comparison.
		/// </summary>
		private static void Encode(CompressedItemGroup group, BitStream output)
		{
			MultiSetInt alphabetItemCodes = new MultiSetInt();
			MultiSetInt distanceItemCodes = new MultiSetInt();

			foreach (CompressedItem item in group.Items)
			{
				if(item is LiteralByte)
					alphabetItemCodes.Add(((LiteralByte)item).Value);
				else if (item is LengthDistancePair)
				{
					LengthDistancePair ldPair = item as LengthDistancePair;

					alphabetItemCodes.Add(DeflateCoding.Length[ldPair.Length].Code);
					distanceItemCodes.Add(DeflateCoding.Distance[ldPair.Distance].Code);
				}
			}
			alphabetItemCodes.Add(256); // add EOB
			
			if (distanceItemCodes.Count == 0) // Fixed Huffman Code for entire group 
			{
				WriteDefaultCodedBlock(group, output);
			}
			else
			{
				HuffmanCodes codes = new HuffmanCodes(alphabetItemCodes, distanceItemCodes);
				WriteDynamicCodedBlock(group, output, codes);
			}
		}

		private static void WriteDefaultCodedBlock(CompressedItemGroup group, BitStream output)
		{
			// Block header: one final-flag bit, then the two-bit block type.
			output.WriteBit(group.IsFinal);
			output.WriteBits((int)BlockType.FixedHuffmanCodes, 2);
			
			WriteBlockContent(group, output, HuffmanCodes.Default);
		}

		private static void WriteDynamicCodedBlock(CompressedItemGroup group, BitStream output, HuffmanCodes huffmanCodes)
		{
			output.WriteBit(group.IsFinal);
			output.WriteBits((int)BlockType.DynamicHuffmanCodes, 2);

			// The dynamic code table sits between the block type and the coded symbols, the same
			// order in which Decode and HuffmanCodes.Decode read them.
			huffmanCodes.Encode(output);
			
			WriteBlockContent(group, output, huffmanCodes);
		}


		/// <summary>
		/// A length/distance pair is written as the length symbol and its extra bits, then the
		/// distance symbol and its extra bits.
		/// </summary>
		private static void WriteBlockContent(CompressedItemGroup group, BitStream output, HuffmanCodes huffmanCodes)
		{
			foreach (CompressedItem item in group.Items)
			{
				if(item is LiteralByte)
				{
					LiteralByte lbyte = item as LiteralByte;
					huffmanCodes.WriteLiteral(output, lbyte.Value);
				}
				else if (item is LengthDistancePair)
				{
					LengthDistancePair ldPair = item as LengthDistancePair;

					huffmanCodes.WriteLength(output, ldPair.Length);
					huffmanCodes.WriteDistance(output, ldPair.Distance);
				}
			}
			
			huffmanCodes.WriteLiteral(output, 256); // End of block
		}

		public static byte[] Decompress(byte[] compressed)
		{
			MemoryStream input = new MemoryStream(compressed);
			MemoryStream output= new MemoryStream();
			Decompress(input, output);
			return output.ToArray();
		}

		public static void Decompress(Stream input, Stream output)
		{
			Decode(new BitStream(input), new BitStream(output));
		}

		private static void Decode(BitStream input, BitStream output)
		{
			// The final flag is read at the start of each block, so the block that carries it is
			// still decoded before the loop ends.
			bool endOfStream = false;

			while (!endOfStream)
			{
				endOfStream = Convert.ToBoolean(input.ReadBit());
				BlockType type = (BlockType)input.ReadBits(2);			
				switch (type)
				{
					case BlockType.NoCompression:
						DecodeUncompressedBlock(input, output);
						break;
				
					case BlockType.FixedHuffmanCodes:
						DecodeCompressedBlock(input, output, HuffmanCodes.Default);
						break;

					case BlockType.DynamicHuffmanCodes:
						HuffmanCodes codes = HuffmanCodes.Decode(input);
						DecodeCompressedBlock(input, output, codes);
						break;

					default:
						// In the deflate format the only other two-bit value is the reserved type
						// 3, and it ends decoding here.
						throw new Exception("Unknown block type " + type);
				}
			}
			input.Flush();
			output.Flush();
		}

		private static void DecodeUncompressedBlock(BitStream input, BitStream output)
		{
			// Stored blocks begin on a byte boundary, so the unread bits of the current byte are
			// skipped before LEN and NLEN.
			input.GotoNextByte();
	
			ushort len  = input.ReadUInt16();
			ushort nlen = input.ReadUInt16();
	
			// NLEN has to be the one's complement of LEN; any other value means the block header
			// is corrupt.
			if(nlen != Bits.Not(len)) throw new Exception("Error in decode block length");

			byte[] data = input.ReadBytes(len);
			output.WriteBytes(data);
		}

		private static void DecodeCompressedBlock (	BitStream input, BitStream output, HuffmanCodes huffmanCodes)
		{
			while(true)
			{
				int	alphabet = huffmanCodes.ReadLiteralOrLength(input);
				// Alphabet values 0 to 255 are literal bytes and 256 ends the block. Values 257 to
				// 285 are length codes followed by a distance code. Anything else is rejected.
				if (alphabet >= 0 && alphabet < 256)
				{
					output.WriteByte((byte)alphabet);					
				}
				else if(alphabet == 256)
				{
					return;				
				}
				else if(alphabet >= 257 && alphabet <= 285)
				{
					int length = DecodeSymbol(input, alphabet, DeflateCoding.Length);
					int distance = DecodeSymbol(input, huffmanCodes.ReadDistance(input), DeflateCoding.Distance);
					CopyBytes(output, distance, length);	
				}
				else
				{
					throw new Exception("Invalid literal/length value");
				}
				
			}
		}

		private static void CopyBytes(BitStream output, int distance, int length)
		{
			// A distance can reach back only into output already written, counted from the current
			// output position.
			if (distance <= 0 || distance > output.Position)
				throw new Exception("Invalid distance " + distance);

			long sourcePos = output.Position - distance;
			
			byte[] toCopy = output.PeekBytes(sourcePos, length);
			// An empty copy for a nonzero length is reported as a bad distance as well.
			if (toCopy.Length == 0 && length > 0)
				throw new Exception("Invalid distance " + distance);

			// When the run read back is shorter than length, as in an overlapping copy, it is
			// repeated. Example: the output ends in "AB" with distance 2 and length 5, so toCopy
			// is "AB", repeatCount is 2 and left is 1. That writes "ABABA".
			if (toCopy.Length < length)
			{
				// length is larger than distance, repeat some bytes
				int repeatCount = length/toCopy.Length;
				int left   = length%toCopy.Length;

				for (int i=0; i<repeatCount; i++)
					output.WriteBytes(toCopy);

				if (left > 0)
					output.WriteBytes(toCopy, 0, left);
			}
			else
			{
				output.WriteBytes(toCopy);
			}
		}
	
		private static int DecodeSymbol(BitStream input, int symbol, SymbolCoding coding)
		{
			// The decoded value is the symbol's base from the coding table plus an unsigned number
			// read from that symbol's count of extra bits.
			int result = coding.GetSymbolBase(symbol);
			int extraBitsNum = coding.GetSymbolExtrabits(symbol);
			if (extraBitsNum > 0)
			{
				result += input.ReadBits(extraBitsNum);
			}
			return result;
		}
	}
}
