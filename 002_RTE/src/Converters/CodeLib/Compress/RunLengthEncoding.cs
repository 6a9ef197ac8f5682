/*
 * Collapses runs of consecutive items equal by Equals into (value, count) pairs, e.g. a,a,b gives
 * (a,2),(b,1); an empty sequence gives an empty list.
 */
using System;
using System.Collections;

namespace RTE.Converters.CodeLib.Compress
{
	class RunLengthEncoding
	{
		public static ArrayList Analyze(IEnumerable list)
		{
			ArrayList result = new ArrayList();
			object value = null;
			int count = 0;
			foreach (object item in list)
			{
				if (count == 0)
				{
					value = item;
					count = 1;
				}
				else
				{
					if (item.Equals(value))
					{
						count++;
					}
					else
					{
						result.Add(new Pair(value, count));
						value = item;
						count = 1;
					}
				}
			}
			if (count > 0)
				result.Add(new Pair(value, count));

			return result;
		}
	}
}
