/*
 * Wraps GDI font calls so font metrics, glyph widths and raw font file data can be read in managed
 * code. Each instance keeps one device context, taken from a Graphics over a small bitmap, for its
 * whole lifetime. SelectFont must be called before the metric and data calls so they describe that
 * font. Singleton hands out one shared instance, created on first access.
 */
using System;
using System.Drawing;
using System.Drawing.Text;
using System.Drawing.Printing;
using System.Runtime.InteropServices;
using System.Resources;

namespace RTE.Convertor.PDF
{
	public class GDI32API
	{
		#region constants
		/// <summary>
		/// Character set codes as used in a GDI font description; HANGEUL_CHARSET and
		/// HANGUL_CHARSET are the same value.
		/// </summary>
		public const byte ANSI_CHARSET = 0;
		public const byte DEFAULT_CHARSET = 1;
		public const byte SYMBOL_CHARSET = 2;
		public const byte MAC_CHARSET = 77;
		public const byte SHIFTJIS_CHARSET = 128;
		public const byte HANGEUL_CHARSET = 129;
		public const byte HANGUL_CHARSET = 129;
		public const byte JOHAB_CHARSET = 130;
		public const byte GB2312_CHARSET = 134;
		public const byte CHINESEBIG5_CHARSET = 136;
		public const byte GREEK_CHARSET = 161;
		public const byte TURKISH_CHARSET = 162;
		public const byte VIETNAMESE_CHARSET = 163;
		public const byte HEBREW_CHARSET = 177;
		public const byte ARABIC_CHARSET = 178;
		public const byte BALTIC_CHARSET = 186;
		public const byte RUSSIAN_CHARSET = 204;
		
		public const byte THAI_CHARSET = 222;
		public const byte EASTEUROPE_CHARSET = 238;
		public const byte OEM_CHARSET = 255;
		#endregion
		
		private Graphics g;
		private IntPtr hdc;
		/// <summary>
		/// Holds the currently selected font handle so it can be deleted when another font replaces
		/// it.
		/// </summary>
		private IntPtr hfont = IntPtr.Zero;
		
		[DllImport("gdi32.dll", EntryPoint="GetTextMetricsA", CharSet=CharSet.Ansi)]
		private static extern bool GetTextMetricsA(IntPtr hdc, ref LPTEXTMETRIC lptm);

		[DllImport("gdi32.dll", EntryPoint="GetCharWidthFloat")]
		public static extern int GetCharWidthFloat (IntPtr hdc, int iFirstChar, int iLastChar, ref float pxBuffer);

		[DllImport("gdi32.dll",  EntryPoint="SelectObject", CharSet=CharSet.Auto)] 
		private static extern IntPtr SelectObject(IntPtr hdc, IntPtr hgdiobj);

		[DllImport("gdi32.dll")]
		private static extern bool DeleteObject(IntPtr hObject);


		[DllImport("gdi32.dll")]
		public static extern uint GetFontData(IntPtr hdc, uint dwTable, uint dwOffset, [Out] byte[] lpvBuffer, uint cbData);
	
		[DllImport("gdi32.dll")]
		public static extern uint GetOutlineTextMetrics(IntPtr hdc, uint cbData, IntPtr ptrZero);

		[DllImport("Kernel32.dll", CharSet = 
						CharSet.Auto)] public static extern long GetLastError();
		
		[DllImport("gdi32.dll")]
		private static extern bool GetCharABCWidths(IntPtr hdc, uint uFirstChar, uint uLastChar, [Out] ABC[] lpabc);
		
		private static GDI32API singleton = null;
		public static GDI32API Singleton { 
			get { 
				if(singleton == null) singleton = new GDI32API(); 
				return singleton; 
			}
		}

		public GDI32API() {
			Bitmap image = new Bitmap(20,20);
			g = Graphics.FromImage(image);
			hdc = g.GetHdc();
		}

		public bool GetTextMetrics(ref LPTEXTMETRIC lptm)
		{
			return GetTextMetricsA(hdc, ref lptm);
		}

		public void GetCharWidthFloat (int iFirstChar, int iLastChar, ref float[] pxBuffer)
		{
			// Passes the first element by reference so GDI fills the array from there. The array
			// needs iLastChar-iFirstChar+1 entries.
			GetCharWidthFloat(hdc, iFirstChar, iLastChar, ref pxBuffer[0]);
		}
		
		public bool GetOutlineTextMetrics(ref OUTLINETEXTMETRIC oltm) 
		{
			// The first call with a zero size returns the size the structure needs. A zero result
			// means no outline metrics, for example when the selected font isn't TrueType.
			uint sz = GetOutlineTextMetrics(hdc, 0, IntPtr.Zero);
			if(sz==0) return false;
			IntPtr pMetrics = Marshal.AllocHGlobal((int)sz);
			try{
				if (GetOutlineTextMetrics(hdc, sz, pMetrics) != 0){
					oltm = (OUTLINETEXTMETRIC)Marshal.PtrToStructure(pMetrics, typeof(Convertor.PDF.OUTLINETEXTMETRIC));
				}
			} 
			finally {
				Marshal.FreeHGlobal(pMetrics);
			}
			return true;
		}
		
		public byte[] GetFontData(){
			// Table 0 asks for the whole font file. The call with a null buffer only reports its
			// size, then a second call fills an array of that size.
			uint size = GetFontData(hdc, 0, 0, null, 1);
			byte[] fData = new byte[size];
			GetFontData(hdc, 0, 0, fData, size);
			return fData;
		}
		public void GetCharABCWidths(uint uFirstChar, uint uLastChar, ref ABC[] lpabc)
		{
			// The array must already hold uLastChar-uFirstChar+1 entries.
			GetCharABCWidths(hdc, uFirstChar, uLastChar, lpabc);
		}
		public void SelectFont(Font font)
		{
			IntPtr newFont = font.ToHfont();
			// The previous handle is deleted only after the new font has replaced it in the device
			// context.
			SelectObject(hdc, newFont);
			if (hfont != IntPtr.Zero) DeleteObject(hfont);
			hfont = newFont;
		}

	}
}
