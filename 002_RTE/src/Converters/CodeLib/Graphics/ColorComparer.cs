using System.Drawing;

namespace RTE.Converters.CodeLib.Graphics
{
	internal class ColorComparer
	{
		/// <summary>
		/// Compares the colour values only; Color.Equals also compares names.
		/// </summary>
		public static bool ColorEqual(Color a, Color b)
		{
			return a.ToArgb() == b.ToArgb();
		}
	}
}
