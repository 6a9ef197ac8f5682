using System;
using System.Drawing;

namespace RTE.Converters.Pdf {
	/// <summary>
	/// Represents the size of a paper.
	/// </summary>
	/// <remarks>
	/// Note: The values of the paper sizes are almost correct but estimated.
	/// </remarks>
	public class PaperSize {
		/// <summary>
		/// One point is 1/72 inch. PaperSize values are in points.
		/// </summary>
		public static double UserUnit = 1.0/72.0;
		/// <summary>
		/// Centimetres per point, 2.54/72 ≈ 0.03528; dividing a length in centimetres by it gives
		/// points.
		/// </summary>
		public static double UserUnitcm = UserUnit * 2.54;

		/// <summary>
		/// Gets or sets the width of the paper.
		/// </summary>
		public double Width;	
		
		/// <summary>
		/// Gets or sets the height of the paper.
		/// </summary>
		public double Height;

		/// <summary>
		/// Initializes a new instance of the <see cref="PaperSize"/> class with the specified width and height dimensions.
		/// </summary>
		/// <param name="width">The width of the paper size. Note that the Y-axis is upwards with origin in the bottom-left corner of the page.</param>
		/// <param name="height">The height of the paper size.</param>
		public PaperSize(double width, double height) {
			this.Width = width;
			this.Height = height;
			// Both sides must be positive. The fields are assigned first, so this object is only
			// returned if both checks pass.
			if(this.Width <= 0) throw new Exception("Page width must be greater than zero.");
			if(this.Height <= 0) throw new Exception("Page height must be greater than zero.");
		}

		/// <summary>
		/// Gets a rotated version of this paper size.
		/// </summary>
		public PaperSize Rotate {
			// Swaps width and height for landscape. It creates a new instance and leaves this one
			// unchanged.
			get { return new PaperSize(this.Height, this.Width); }
		}
		
		/// <summary>
		/// Gets a rounded version of this paper size.
		/// </summary>
		/// <value>A rounded <see cref="PaperSize"/> instance.</value>
		public PaperSize Round() {
			// Math.Round uses banker's rounding by default, so an exact .5 goes to the even whole
			// point.
			return new PaperSize(Math.Round(Width), Math.Round(Height));
		}

		/// <summary>
		/// Gets the size of the paper in pixels, assuming 72 points per inch.
		/// </summary>
		public SizeF ToPixels() {
			// 96 px per inch versus 72 points per inch gives the factor 4/3; 612 points → 816 px.
			return new SizeF((float) (Width * 4 / 3), (float) (Height * 4 / 3));
		} 

		/// <summary>
		/// Creates a PaperSize instance from the specified dimension.
		/// </summary>
		public static PaperSize InPixels(SizeF size) {
			// Inverse of ToPixels: 816 px × 3/4 = 612 points.
			return new PaperSize(size.Width * 3 / 4, size.Height * 3 / 4);
		}

		/// <summary>
		/// Creates a PaperSize instance in centimeters from the specified dimension.
		/// </summary>
		public static PaperSize InCentimeters(double Width, double Height) {			
			// For example, 21 cm / 0.03528 ≈ 595.3, which rounds to 595 points.
			return new PaperSize(Width / PaperSize.UserUnitcm, Height / PaperSize.UserUnitcm);
		}

		/// <summary>
		/// Creates a PaperSize instance in inches from the specified dimension.
		/// </summary>
		public static PaperSize InInches(double Width, double Height) {			
			return new PaperSize(Width / PaperSize.UserUnit, Height / PaperSize.UserUnit);
		}
		
		
		/// <summary>
		/// Sizes are computed from centimetres, so even inch-based formats are approximate: 21.6 cm
		/// → 612.3 → 612 points.
		/// </summary>
		public static readonly PaperSize Letter							= InCentimeters(21.6	,	27.9).Round();
		/// <summary>
		/// These fields initialise in textual order, so each _Rotated entry must follow the size it
		/// rotates or it would read null.
		/// </summary>
		public static readonly PaperSize Letter_Rotated		= Letter.Rotate;

		public static readonly PaperSize Legal							= InCentimeters(21.6	,	35.6).Round();
		public static readonly PaperSize Legal_Rotated			= Legal.Rotate;

		public static readonly PaperSize Executive					= InCentimeters(19		,	25.4).Round();
		public static readonly PaperSize Executive_Rotated			= Executive.Rotate;

		public static readonly PaperSize Ledger							= InCentimeters(27.9	,	43.2).Round();
		public static readonly PaperSize Ledger_Rotated			= Ledger.Rotate;

		public static readonly PaperSize A0								= InCentimeters(84.1	,	118.9).Round();
		public static readonly PaperSize A0_Rotated				= A0.Rotate;

		public static readonly PaperSize A1								= InCentimeters(59.4	,	84.1).Round();
		public static readonly PaperSize A1_Rotated				= A1.Rotate;

		public static readonly PaperSize A2								= InCentimeters(42		,	59.4).Round();
		public static readonly PaperSize A2_Rotated				= A2.Rotate;

		public static readonly PaperSize A3								= InCentimeters(29.7	,	42).Round();
		public static readonly PaperSize A3_Rotated				= A3.Rotate;

		/// <summary>
		/// 21 × 29.7 cm gives 595 × 842 points after rounding.
		/// </summary>
		public static readonly PaperSize A4								= InCentimeters(21		,	29.7).Round();
		public static readonly PaperSize A4_Rotated				= A4.Rotate;

		public static readonly PaperSize A5								= InCentimeters(14.8	,	21).Round();
		public static readonly PaperSize A5_Rotated				= A5.Rotate;

		public static readonly PaperSize A6								= InCentimeters(10.5	,	14.8).Round();
		public static readonly PaperSize A6_Rotated				= A6.Rotate;

		public static readonly PaperSize A7								= InCentimeters(7.4		,	10.5).Round();
		public static readonly PaperSize A7_Rotated				= A7.Rotate;

		public static readonly PaperSize A8								= InCentimeters(5.2		,	7.4).Round();
		public static readonly PaperSize A8_Rotated				= A8.Rotate;

		public static readonly PaperSize A9								= InCentimeters(3.7		,	5.2).Round();
		public static readonly PaperSize A9_Rotated				= A9.Rotate;

		public static readonly PaperSize A10							= InCentimeters(2.6		,	3.7).Round();
		public static readonly PaperSize A10_Rotated			= A10.Rotate;

		public static readonly PaperSize B0								= InCentimeters(100		, 141.4).Round();
		public static readonly PaperSize B0_Rotated				= B0.Rotate;

		public static readonly PaperSize B1								= InCentimeters(70.7	 , 100).Round();
		public static readonly PaperSize B1_Rotated				= B1.Rotate;

		public static readonly PaperSize B2								= InCentimeters(50		,  70.7).Round();
		public static readonly PaperSize B2_Rotated				= B2.Rotate;

		public static readonly PaperSize B3								= InCentimeters(35.3	,	50).Round();
		public static readonly PaperSize B3_Rotated				= B3.Rotate;

		public static readonly PaperSize B4								= InCentimeters(25		,	35.3).Round();
		public static readonly PaperSize B4_Rotated				= B4.Rotate;

		public static readonly PaperSize B5								= InCentimeters(17.6	,	25).Round();
		public static readonly PaperSize B5_Rotated				= B5.Rotate;

		public static readonly PaperSize B6								= InCentimeters(12.5	,	17.6).Round();
		public static readonly PaperSize B6_Rotated				= B6.Rotate;

		public static readonly PaperSize B7								= InCentimeters(8.8		,	12.5).Round();
		public static readonly PaperSize B7_Rotated				= B7.Rotate;

		public static readonly PaperSize B8								= InCentimeters(6.2		,	8.8).Round();
		public static readonly PaperSize B8_Rotated				= B8.Rotate;

		public static readonly PaperSize B9								= InCentimeters(4.4		,	6.2).Round();
		public static readonly PaperSize B9_Rotated				= B9.Rotate;

		public static readonly PaperSize B10							= InCentimeters(3.1		, 4.4).Round();
		public static readonly PaperSize B10_Rotated			= B10.Rotate;

		public static readonly PaperSize C0								= InCentimeters(91.7, 129.7).Round();
		public static readonly PaperSize C0_Rotated				= C0.Rotate;

		public static readonly PaperSize C1								= InCentimeters(64.8,  91.7).Round();
		public static readonly PaperSize C1_Rotated				= C1.Rotate;

		public static readonly PaperSize C2								= InCentimeters(45.8,  64.8).Round();
		public static readonly PaperSize C2_Rotated				= C2.Rotate;

		public static readonly PaperSize C3								= InCentimeters(32.4,  45.8).Round();
		public static readonly PaperSize C3_Rotated				= C3.Rotate;

		public static readonly PaperSize C4								= InCentimeters(22.9,  32.4).Round();
		public static readonly PaperSize C4_Rotated				= C4.Rotate;

		public static readonly PaperSize C5								= InCentimeters(16.2,  22.9).Round();
		public static readonly PaperSize C5_Rotated				= C5.Rotate;

		public static readonly PaperSize C6								= InCentimeters(11.4,  16.2).Round();
		public static readonly PaperSize C6_Rotated				= C6.Rotate;

		public static readonly PaperSize C7								= InCentimeters(8.1  ,  11.4).Round();
		public static readonly PaperSize C7_Rotated				= C7.Rotate;

		public static readonly PaperSize C8								= InCentimeters(5.7  ,  8.1).Round();
		public static readonly PaperSize C8_Rotated				= C8.Rotate;

		public static readonly PaperSize C9								= InCentimeters(4    ,  5.7).Round();
		public static readonly PaperSize C9_Rotated				= C9.Rotate;

		public static readonly PaperSize C10							= InCentimeters(2.8  ,  4).Round();
		public static readonly PaperSize C10_Rotated			= C10.Rotate;
	}	
}
