/*
 * Describes a fill or stroke color as a device color space plus its component values, and picks
 * the operator that sets it. PdfContentStream.SetColor writes the components followed by that
 * operator.
 */
using System;
using System.Drawing;

namespace RTE.Converters.Pdf
{
	//CN: all operations are stored in GraphicsState,
	//	PdfColor just specifies parameters of operation;
	//	PdfColor can be used to any object which needs color parameter; and it can be reused easily;

	public class PdfColor
	{
		public ColorSpace ColorSpace;
		public PdfArray Components;

		public PdfColor(ColorSpace colorSpace)
		{
			ColorSpace = colorSpace;

			Components = new PdfArray();
			// Components are written bare as operands, e.g. "1 0 0" before rg, not as a bracketed
			// array.
			Components.writebrackets = false;
		}
		
		public static PdfColor Gray(double gray)
		{
			var g = new PdfColor(ColorSpace.DeviceGray);
			g.Components.Add(new PdfReal(gray));
			return g;
		}

		public static PdfColor RGB(double red, double green, double blue)
		{
			var rgb = new PdfColor(ColorSpace.DeviceRGB);
			rgb.Components.Add(new PdfReal(red));
			rgb.Components.Add(new PdfReal(green));
			rgb.Components.Add(new PdfReal(blue));
			return rgb;
		}

		public static PdfColor CMYK(double cyan, double magenta, double yellow, double black)
		{
			PdfColor cmyk = new PdfColor(ColorSpace.DeviceCMYK);
			cmyk.Components.Add(new PdfReal(cyan));
			cmyk.Components.Add(new PdfReal(magenta));
			cmyk.Components.Add(new PdfReal(yellow));
			cmyk.Components.Add(new PdfReal(black));
			return cmyk;
		}

		public static PdfColor From(System.Drawing.Color color)
		{
			// System.Drawing channels run from 0 to 255 and PDF device components from 0 to 1, so
			// each channel is divided by 255.0; alpha is dropped.
			return RGB(color.R / 255.0, color.G / 255.0, color.B / 255.0);
		}

		public string Operator(bool forStroke)
		{
			string s = "";
			switch (this.ColorSpace)
			{
				case ColorSpace.DeviceGray:
					s = "g";
					break;
				case ColorSpace.DeviceRGB:
					s = "rg";
					break;
				case ColorSpace.DeviceCMYK:
					s = "k";
					break;
			}
			// Stroke operators are the uppercase forms G, RG and K. A color space outside the
			// three device spaces yields an empty operator.
			if (forStroke)
				s = s.ToUpper();
			return s;
		}

	}
}
