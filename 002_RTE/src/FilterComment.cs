/*
 * Keeps an HTML comment as its raw source text.
 */
namespace RTE
{
	internal class FilterComment : FilterNode
	{
		public FilterComment(string code)
		{
			RawCode = code;
		}
	}
}
