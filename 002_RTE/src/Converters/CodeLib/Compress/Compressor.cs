/*
 * Turns a byte stream into LZ77 items, which are literal bytes and length/distance
 * back-references. Each three-byte sequence is keyed to the ascending list of positions where it
 * occurred. At each position, the keyed positions within 32768 bytes are tried newest first, and
 * each match is extended up to 258 bytes. Normal mode registers every position a match covers,
 * fast mode registers only its start, and lazy mode holds each match back one byte in case the
 * next position matches longer.
 */
using System;
using System.Collections;
using System.IO;

namespace RTE.Converters.CodeLib.Compress
{
	internal class Compressor
	{
		/// <summary>
		/// Upper bounds for a match's length and its distance, also passed to the reader.
		/// </summary>
		private const int MaximumLength = 258;
		private const int MaximumDistance = 32768;

		public static IEnumerable AnalyzeItems(Stream input)
		{
			DoubleBufferedStreamReader reader = new DoubleBufferedStreamReader(input, MaximumLength, MaximumDistance);
			Hashtable chain = new Hashtable();

			ArrayList items = new ArrayList();

			foreach (CompressedItem item in AnalyzeItems(reader, chain))
			{
				items.Add(item);
			}
			return items;
		}

		public static IEnumerable AnalyzeItems(Stream input, CompressionOption option)
		{
			DoubleBufferedStreamReader reader = new DoubleBufferedStreamReader(input, MaximumLength, MaximumDistance);
			Hashtable chain = new Hashtable();

			ArrayList items = new ArrayList();

			switch (option)
			{
				case CompressionOption.Faster:
					foreach (CompressedItem item in AnalyzeItemsFastMode(reader, chain))
					{
						items.Add(item);
					}
					break;
				case CompressionOption.Normal:
					foreach (CompressedItem item in AnalyzeItems(reader, chain))
					{
						items.Add(item);
					}
					break;
				case CompressionOption.Smaller:
					foreach (CompressedItem item in AnalyzeItemsLazyMode(reader, chain))
					{
						items.Add(item);
					}
					break;
			}
			return items;
		}

		private static IEnumerable AnalyzeItems(DoubleBufferedStreamReader input, Hashtable chain)
		{
			ArrayList result = new ArrayList();

			while (true)
			{
				int key = Examine3Bytes(input);
				if (key == -1) break;
				ArrayList positions = GetPositions(chain, key);

				if (positions.Count > 0)
				{
					// Drops positions too far back before any match is measured, so every emitted
					// distance stays within MaximumDistance.
					SlideWindow(positions, input.Position);
				}

				bool flag = false;
				if (positions.Count > 0)
				{
					// Any remaining position shares the current three bytes, so Match returns at
					// least 3 and a non-empty list always yields a pair.
					LengthDistancePair pair = FindLongestMatch(input, positions);
					if (pair.Length > 0)
					{
						result.Add(pair);
						// The match start is registered, then each following covered position
						// under its own key, so later searches can reference bytes inside this
						// match.
						positions.Add(input.Position);

						for (int i = 0; i < pair.Length - 1; i++)
						{
							input.Position = input.Position + 1;
							key = Examine3Bytes(input);
							GetPositions(chain, key).Add(input.Position);
						}

						input.Position = input.Position + 1;
						flag = true;
					}
				}
				if (flag == false)
				{
					positions.Add(input.Position);
					byte value = input.ReadByte();
					result.Add(new LiteralByte(value));
				}
			}
			byte[] array = input.ReadToEnd();
			if (array.Length > 0)
			{
				//Copy remain 0~2 bytes
				foreach (byte value in array)
					result.Add(new LiteralByte(value));
			}
			return result;
		}

		private static IEnumerable AnalyzeItemsFastMode(DoubleBufferedStreamReader input, Hashtable chain)
		{
			ArrayList result = new ArrayList();

			while (true)
			{
				int key = Examine3Bytes(input);
				if (key == -1) break;
				ArrayList positions = GetPositions(chain, key);
				if (positions.Count > 0)
				{
					SlideWindow(positions, input.Position);
				}
				bool flag = false;
				if (positions.Count > 0)
				{
					LengthDistancePair pair = FindLongestMatch(input, positions);
					if (pair.Length > 0)
					{
						result.Add(pair);
						positions.Add(input.Position);
						// Jumps over the whole match without registering its inner positions, so
						// later searches see fewer candidates.
						input.Position += pair.Length;
						flag = true;
					}
				}
				if (flag == false)
				{

					positions.Add(input.Position);
					byte value = input.ReadByte();
					result.Add(new LiteralByte(value));
				}
			}
			byte[] array = input.ReadToEnd();
			if (array.Length > 0)
			{
				//Copy remain 0~2 bytes
				foreach (byte value in array)
					result.Add(new LiteralByte(value));
			}
			return result;
		}

		/// <summary>
		/// A match is held in lastPair with its first byte in lastByte, and is emitted only if the
		/// match one byte later is not longer; otherwise the held byte becomes a literal.
		/// </summary>
		private static IEnumerable AnalyzeItemsLazyMode(DoubleBufferedStreamReader input, Hashtable chain)
		{
			LengthDistancePair noPair = new LengthDistancePair(0, 0);
			LengthDistancePair lastPair = noPair;
			byte lastByte = 0;
			bool hasByte = false;

			ArrayList result = new ArrayList();
			while (true)
			{
				LengthDistancePair current = FindLongestMatch(input, chain);
				if (current == null) break;
				ChainPosition(input, chain);
				if (current.Length > lastPair.Length || lastPair.Length == 0)
				{
					if (hasByte)
					{
						result.Add(new LiteralByte(lastByte));
					}

					lastByte = input.ReadByte();
					lastPair = current;
					hasByte = true;
					continue;
				}
				else //Last match is better
				{
					result.Add(lastPair);
					// The reader already sits one past the held match's start, so Length-2 steps
					// register the rest and the last increment lands just past it: length 5 at p
					// registers p+2..p+4 and ends at p+5.
					for (int i = 2; i < lastPair.Length; i++)
					{
						input.Position = input.Position + 1;
						ChainPosition(input, chain);
					}
					input.Position += 1;
					lastPair = noPair;
					hasByte = false;
				}
			}
			if (hasByte)
			{
				if (lastPair.Length > 0)
				{
					result.Add(lastPair);
					input.Position += lastPair.Length - 1;
				}
				else
				{
					result.Add(new LiteralByte(lastByte));
				}
			}

			byte[] array = input.ReadToEnd();
			if (array.Length > 0)
			{
				if (array.Length > 3)
					throw new Exception(array.Length + " bytes uncompressed.");

				foreach (byte value in array)
					result.Add(new LiteralByte(value));
			}
			return result;
		}

		private static void ChainPosition(DoubleBufferedStreamReader input, Hashtable chain)
		{
			int key = Examine3Bytes(input);
			GetPositions(chain, key).Add(input.Position);
		}

		private static LengthDistancePair FindLongestMatch(DoubleBufferedStreamReader input, Hashtable chain)
		{
			int key = Examine3Bytes(input);
			if (key == -1) return null;
			ArrayList positions = GetPositions(chain, key);
			if (positions.Count > 0)
			{
				SlideWindow(positions, input.Position);
			}
			return FindLongestMatch(input, positions);
		}

		private static ArrayList GetPositions(Hashtable chain, int key)
		{
			if (chain.ContainsKey(key) == false)
			{
				chain[key] = new ArrayList();
			}
			return (ArrayList)chain[key];
		}

		/// <summary>
		/// Tries candidates newest to oldest; the strict comparison keeps the nearest among equally
		/// long matches. Position and mode are restored after the probes.
		/// </summary>
		private static LengthDistancePair FindLongestMatch(DoubleBufferedStreamReader input, ArrayList positions)
		{
			input.Mode = DoubleBufferedStreamReader.WorkMode.Seeking;
			long originalPos = input.Position;
			int bestLength = 0;
			int bestDist = 0;
			byte[] nextBytes = input.PeekBytes(MaximumLength);
			for (int i = positions.Count - 1; i >= 0; i--)
			{
				int length = Match(input, (long)positions[i], nextBytes);
				int dist = (int)(originalPos - (long)positions[i]);
				if (length > bestLength)
				{
					bestLength = length;
					bestDist = dist;
				}
			}
			input.Position = originalPos;
			input.Mode = DoubleBufferedStreamReader.WorkMode.Reading;
			return new LengthDistancePair(bestLength, bestDist);
		}

		/// <summary>
		/// Relies on ascending positions: leading entries more than 32768 behind are dropped up to
		/// the first in range, e.g. at 40000 position 7000 goes but 7232 stays.
		/// </summary>
		private static void SlideWindow(ArrayList positions, long currentPos)
		{
			ArrayList removedItems = new ArrayList();
			foreach (long pos in positions)
			{
				if (currentPos - pos > MaximumDistance)
				{
					removedItems.Add(pos);
				}
				else
				{
					break;
				}
			}
			foreach (long item in removedItems)
			{
				positions.Remove(item);
			}
		}

		/// <summary>
		/// The key already proves the first three bytes equal, so counting starts at offset 3 and
		/// runs up to the peeked length, at most 258.
		/// </summary>
		private static int Match(DoubleBufferedStreamReader input, long pos, byte[] nextBytes)
		{
			int length = 3;
			input.Position = pos + length;
			while (length < nextBytes.Length)
			{
				if (input.ReadByte() == nextBytes[length])
				{
					length = length + 1;
				}
				else
				{
					break;
				}
			}
			return length;
		}

		private static int Examine3Bytes(DoubleBufferedStreamReader input)
		{
			byte[] buffer = input.PeekBytes(3);
			if (buffer.Length == 3)
			{
				// Shift binds looser than addition, so this is b0*65536 + b1*256 + b2: bytes 1, 2,
				// 3 give 66051.
				int key = ((buffer[0] << 8) + buffer[1] << 8) + buffer[2];
				return key;
			}
			else
				return -1;
		}
	}
}
