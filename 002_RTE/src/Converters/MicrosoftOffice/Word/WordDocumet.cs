/*
 * Declares a class with no state beyond an empty constructor.
 */
using RTE.Converters.Rtf;
using RTE.Converters.LayoutSystem;

namespace RTE.Converters.MicrosoftOffice.Word
{
	internal class WordDocumet
	{
		public WordDocumet()
		{
		}
	}
}
