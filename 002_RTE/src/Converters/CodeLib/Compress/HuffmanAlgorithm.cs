/*
 * A class with only an empty constructor and no members.
 */
namespace RTE.Converters.CodeLib.Compress
{
	internal class HuffmanAlgorithm
	{
		public HuffmanAlgorithm()
		{
		}
	}
}
