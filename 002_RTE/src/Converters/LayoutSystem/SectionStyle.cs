/*
 * Holds section column settings, defaulting to one column, 720 spacing.
 */
namespace RTE.Converters.LayoutSystem
{
	internal class SectionStyle:BoxStyle
	{
		public int NumberOfColumns=1;
		public int ColumnWidth=0;
		public int SpaceBetweenColumns=720;
		public SectionStyle()
		{
		}
	}
}
