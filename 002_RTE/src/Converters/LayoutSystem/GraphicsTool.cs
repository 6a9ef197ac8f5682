using System.Drawing;

namespace RTE.Converters.LayoutSystem
{
	///<summary>
	/// Summary description for GraphicsTool.
	///</summary>
	internal class GraphicsTool
	{
		private static Bitmap	canvas;
		private static Graphics graphics;
		/// <summary>
		/// Uses one shared off-screen surface for all measuring, so sizes follow its resolution
		/// instead of the target device.
		/// </summary>
		static GraphicsTool()
		{
			GraphicsTool.canvas = new Bitmap(100,100);
			GraphicsTool.graphics = Graphics.FromImage(canvas);
		}

		///<summary>
		/// Measures the size, in pixels, of a string
		///</summary>
		public static SizeF MeasureString(string text, Font font)
		{
			return GraphicsTool.graphics.MeasureString(text, font);
		}

		public static float GetCharWidth(char ch, Font font)
		{
			return GraphicsTool.graphics.MeasureString(ch.ToString(),font).Width;
		}
	}
}
