/*
 * Declares a glyph-width struct plus PDF version and character-encoder enums.
 */
using System.Drawing.Imaging;
using System.Security.Cryptography;

namespace RTE.Convertor.PDF
{
	public struct ABC
	{
		public int	abcA;
		public uint	abcB;
		public int	abcC;
	}

	public enum PDFVersion
	{
		/// <summary>
		/// Set to 3 so that V14, V15 and V16 become 4, 5 and 6.
		/// </summary>
		V13			= 3,
		V14			,
		V15			,
		V16
	}

	public enum PDFCharEncoder
	{
		ceNone		= 0,
		ceWinAnsi	= 1,
		cePDF		= 2,
		ceUnicode	= 3
	}
}
