/*
 * Keeps a parsed piece of markup unchanged as its raw source.
 */
using System.Web;

namespace RTE
{
	internal class FilterOhter : FilterNode
	{
		public FilterOhter(string code)
		{
			RawCode = code;
		}
	}
}
