using System;
using System.Collections;

namespace RTE.Converters.CodeLib
{
	/// <summary>
	/// Two values kept together.
	/// </summary>
	internal class Pair
	{
		public object Left;
		public object Right;

		public Pair(object left, object right)
		{
			Left = left;
			Right = right;
		}
	}

	/// <summary>
	/// Orders ints by value and anything else (the keys of a name tree) by its ordinal text.
	/// </summary>
	internal class IntComparer : IComparer
	{
		public int Compare(object x, object y)
		{
			if (x is int && y is int)
				return ((int)x).CompareTo((int)y);
			return String.CompareOrdinal(Convert.ToString(x), Convert.ToString(y));
		}
	}
}
