/*
 * Decodes and encodes LZW with 9- to 12-bit codes, 256 clearing the table and 257 ending data.
 * Each table entry stores a previous code and a final byte. The decoder keys its table by code and
 * the encoder keys its table by entry. Both pass bits through BitOrder.Reverse and widen codes as
 * the table grows.
 */
using System;
using System.IO;
using System.Collections;
using RTE.Converters.CodeLib.Compress.LempelZivWelch;

namespace RTE.Converters.CodeLib.Compress
{
	internal class Lzw
	{
		const int ClearTableMarker = 256, EOD = 257;

		#region Decode
		public static void Decode(Stream input, Stream output)
		{
			long inPosition = input.Position;

			MemoryStream ins = BitOrder.Reverse(input);
			BitStream bs = new BitStream(ins);
			// The table starts empty and is filled by a clear code, which the encoder emits first;
			// new entries take code table.Count, from 258 on.
			Hashtable table = new Hashtable();
			TableEntry phrase = new TableEntry();
			int oldCode = -1;
			int bits = 9;

			while (true)
			{
				int code = bs.ReadBitsBigEndian(bits);
				if (code == ClearTableMarker)
				{
					//ClearTable
					ClearTable(table);
					oldCode = -1;
					bits = 9;
					continue;
				}
				if (code == EOD || code == -1)
					break;

				if (code < 256)
				{//base table
					// A literal extends the previous string by this byte, except right after a
					// clear. Boxing copies the struct, so reusing phrase leaves stored entries
					// unchanged.
					phrase.RefIndex = oldCode;
					phrase.Symbol = code;
					if (oldCode != -1)
						table.Add(table.Count, phrase);

					output.WriteByte((byte)code);
				}
				else
				{
					int head;
					// A code not yet in the table is accepted only as the very next code, with a
					// known previous code.
					if (!table.ContainsKey(code) && (code != table.Count || oldCode == -1 || !table.ContainsKey(oldCode)))
						throw new Exception("Invalid LZW code.");
					if (table.ContainsKey(code))
					{
						head = GetHead((TableEntry)table[code], table);
						phrase.RefIndex = oldCode;
						phrase.Symbol = head;
						table.Add(table.Count, phrase);
					}
					else
					{//KwKwK
						// An undefined code's string is the previous string plus that string's
						// first byte, e.g. previous "ab" gives "aba".
						head = GetHead((TableEntry)table[oldCode], table);
						phrase.RefIndex = oldCode;
						phrase.Symbol = head;
						table.Add(table.Count, phrase);
					}

					Output(code, table, output);
				}

				// Thresholds sit one below the encoder's because the decoder adds each entry one
				// code later than the encoder does.
				if (bits == 9 && table.Count > 510)
				{
					bits = 10;
				}
				else if (bits == 10 && table.Count > 1022)
				{
					bits = 11;
				}
				else if (bits == 11 && table.Count > 2046)
				{
					bits = 12;
				}

				oldCode = code;
			}
			input.Position = inPosition + bs.Position;
		}

		/// <summary>
		/// Follows RefIndex links to the root, whose byte begins the string; more steps than
		/// entries means a cycle and throws.
		/// </summary>
		private static int GetHead(TableEntry phrase, Hashtable Table)
		{
			if (phrase.RefIndex == -1)
			{
				return phrase.Symbol;
			}
			TableEntry refValue = GetEntry(Table, phrase.RefIndex);
			int steps = 0;
			while (refValue.RefIndex != -1)
			{
				if (++steps > Table.Count)
					throw new Exception("Invalid LZW code.");
				refValue = GetEntry(Table, refValue.RefIndex);
			}
			return refValue.Symbol;
		}

		private static TableEntry GetEntry(Hashtable Table, int index)
		{
			object entry = Table[index];
			if (entry == null)
				throw new Exception("Invalid LZW code.");
			return (TableEntry)entry;
		}

		/// <summary>
		/// Collects bytes from last to first along the links, then reverses them into string order.
		/// </summary>
		private static void Output(int code, Hashtable Table, Stream output)
		{
			ArrayList tempOut = new ArrayList();
			TableEntry phrase = GetEntry(Table, code);
			while (phrase.RefIndex != -1)
			{
				if (tempOut.Count > Table.Count)
					throw new Exception("Invalid LZW code.");
				tempOut.Add((byte)phrase.Symbol);
				phrase = GetEntry(Table, phrase.RefIndex);
			}
			tempOut.Add((byte)phrase.Symbol);
			tempOut.Reverse();

			byte[] o = new byte[tempOut.Count];
			for (int i = 0; i < tempOut.Count; i++)
			{
				o[i] = (byte)tempOut[i];
			}
			output.Write(o, 0, tempOut.Count);
		}
		#endregion

		private static void ClearTable(Hashtable Table, bool byEntry = false)
		{
			Table.Clear();
			for (int i = 0; i <= EOD; i++)
			{
				// The encoder looks codes up by entry, the decoder entries by code.
				if (byEntry)
					Table.Add(new TableEntry(i), i);
				else
					Table.Add(i, new RTE.Converters.CodeLib.Compress.LempelZivWelch.TableEntry(i));
			}
		}

		public static void Encode(Stream input, Stream output)
		{
			MemoryStream mem = new MemoryStream();

			BitStream w = new BitStream(mem);
			IEnumerable list = Analyze(input);
			foreach (Pair pair in list)
			{
				w.WriteBitsBigEndian((int)pair.Left, (int)pair.Right);
			}
			w.Flush();
			mem.Position = 0;
			BitOrder.Reverse(mem, output);
		}

		/// <summary>
		/// Produces (code, bit width) pairs starting with a clear marker; the width is stored per
		/// code because it changes mid-stream.
		/// </summary>
		private static IEnumerable Analyze(Stream input)
		{
			Hashtable Table = new Hashtable();
			ClearTable(Table, true);
			int bits = 9;
			ArrayList stack = new ArrayList();
			stack.Add(new Pair(ClearTableMarker, bits));

			// An empty prefix is not in the table, so the first byte's extended entry equals its
			// root entry and is found.
			TableEntry prefix = new TableEntry(-1);
			TableEntry extended;
			while (true)
			{
				int newChar = input.ReadByte();
				int prefixCodeTemp = Table.ContainsKey(prefix) ? (int)Table[prefix] : -1;
				if (newChar == -1)
				{
					stack.Add(new Pair(prefixCodeTemp, bits));
					break;
				}
				extended = new TableEntry(newChar, prefixCodeTemp);
				if (Table.ContainsKey(extended))
				{
					prefix = extended;
				}
				else
				{
					stack.Add(new Pair(prefixCodeTemp, bits));
					// New codes stop at 4095, and the width reaches 10 once 512 entries exist. A
					// full table emits a clear at the current width and restarts at 9.
					if (Table.Count < 4096)
					{
						Table.Add(extended, Table.Count);
						if (bits == 9 && Table.Count > 511)
						{
							bits = 10;
						}
						else if (bits == 10 && Table.Count > 1023)
						{
							bits = 11;
						}
						else if (bits == 11 && Table.Count > 2047)
						{
							bits = 12;
						}
					}
					else
					{
						ClearTable(Table, true);
						stack.Add(new Pair(ClearTableMarker, bits));
						bits = 9;
					}
					prefix.Symbol = newChar;
					prefix.RefIndex = -1;
				}
			}
			stack.Add(new Pair(EOD, bits));
			return stack;
		}
	}
}
