using System;
using System.Collections;
using System.Drawing;
using System.IO;
using System.Text;

namespace RTE.Converters.CodeLib
{
	internal class Algorithm
	{
		public static int MaximumArray(int[] values)
		{
			return MaximumEnumerable(values);
		}

		public static int MaximumEnumerable(IEnumerable values)
		{
			int max = int.MinValue;
			foreach (int value in values)
				if (value > max) max = value;
			return max;
		}

		/// <summary>
		/// True when the first count bytes of both arrays are the same.
		/// </summary>
		public static bool ArrayEqual(byte[] a, byte[] b, int count)
		{
			if (a.Length < count || b.Length < count) return false;
			for (int i = 0; i < count; i++)
				if (a[i] != b[i]) return false;
			return true;
		}
	}

	internal class StringHelper
	{
		public static string ContactWithDelim(ArrayList items, string delim)
		{
			StringBuilder result = new StringBuilder();
			foreach (object item in items)
			{
				if (result.Length > 0) result.Append(delim);
				result.Append(item);
			}
			return result.ToString();
		}

		/// <summary>
		/// Splits text into words at spaces. Text with CJK characters has no spaces between words,
		/// so it is split into single characters and the font becomes the CJK font 宋体.
		/// </summary>
		public static string[] GetWords(string text, ref Font font)
		{
			if (!HasCJK(text))
				return text.Split(new char[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
			font = new Font("宋体", font.Size, font.Style, font.Unit);
			string[] words = new string[text.Length];
			for (int i = 0; i < text.Length; i++)
				words[i] = text[i].ToString();
			return words;
		}

		private static bool HasCJK(string text)
		{
			foreach (char c in text)
				if (c >= '\u2e80' && c <= '\u9fff' || c >= '\uac00' && c <= '\ud7af' || c >= '\uf900' && c <= '\uffef')
					return true;
			return false;
		}
	}

	internal class TextEncoding
	{
		public static bool FitsInASCIIEncoding(string text)
		{
			foreach (char c in text)
				if (c > 127) return false;
			return true;
		}

		/// <summary>
		/// Splits text into runs, each a Pair of "ascii" or "unicode" and the run's text.
		/// </summary>
		public static IEnumerable GroupTextByEncoding(string text)
		{
			ArrayList runs = new ArrayList();
			int start = 0;
			for (int i = 1; i <= text.Length; i++)
			{
				if (i < text.Length && (text[i] > 127) == (text[start] > 127)) continue;
				runs.Add(new Pair(text[start] > 127 ? "unicode" : "ascii", text.Substring(start, i - start)));
				start = i;
			}
			return runs;
		}
	}

	internal class Bin2Hex
	{
		public static string Encode(byte[] data)
		{
			StringBuilder hex = new StringBuilder(data.Length * 2);
			foreach (byte b in data)
				hex.Append(b.ToString("X2"));
			return hex.ToString();
		}

		/// <summary>
		/// White space is skipped; a last odd digit counts as if 0 followed it (as in PDF).
		/// </summary>
		public static byte[] Decode(string text)
		{
			MemoryStream result = new MemoryStream();
			int high = -1;
			foreach (char c in text)
			{
				if (Char.IsWhiteSpace(c)) continue;
				int digit = Convert.ToInt32(c.ToString(), 16);
				if (high < 0)
					high = digit;
				else
				{
					result.WriteByte((byte)(high << 4 | digit));
					high = -1;
				}
			}
			if (high >= 0) result.WriteByte((byte)(high << 4));
			return result.ToArray();
		}
	}

	internal class StreamHelper
	{
		/// <summary>
		/// Reads from the current position to the end.
		/// </summary>
		public static byte[] ReadToEnd(Stream stream)
		{
			MemoryStream result = new MemoryStream();
			stream.CopyTo(result);
			return result.ToArray();
		}
	}
}
