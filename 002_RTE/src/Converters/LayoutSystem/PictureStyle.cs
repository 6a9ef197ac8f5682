/*
 * Extends item styling with a border that defaults to zero width in black.
 */
using System.Drawing;

namespace RTE.Converters.LayoutSystem
{
	public class PictureStyle : ItemStyle
	{
		public Border Border = new Border(0,Color.Black);
		public PictureStyle()
		{
		}
	}
}
