/*
 * Defines annotation border effects and styles as PDF dictionaries. BorderEffect supplies two
 * shared name codes, S and C, for the S key of AnnotationBorderEffect. AnnotationBorderStyle keeps
 * a width, a one-letter style name and a dash pattern.
 */
using System;

namespace RTE.Converters.Pdf
{
	internal class BorderEffect:PdfName
	{
		public BorderEffect(string code):base(code){}
		public static readonly BorderEffect None			= new BorderEffect("S");
		public static readonly BorderEffect Cloudy			= new BorderEffect("C");
	}

	internal class AnnotationBorderEffect : PdfDictionary
	{
		public BorderEffect Effect
		{
			get
			{
				return this["S"] as BorderEffect;
			}
			set
			{
				this["S"] = value;
			}
		}
		
		public double Intensity
		{
			get
			{
				PdfReal i = this["I"] as PdfReal;
				if(i != null)
				{
					return i.Value;
				}
				return 0;
			}
			set
			{
				this["I"] = new PdfReal(value);
			}
		}

	}

	internal class AnnotationBorderStyle : PdfDictionary
	{
		public AnnotationBorderStyle():base("Border")
		{
			// Writes W explicitly, so a new style already carries width 1 in its output.
			Width = 1;
		}

		public double Width
		{
			get
			{
				PdfReal w = this["W"] as PdfReal;
				if(w != null)
				{
					return w.Value;
				}
				return 1;
			}
			set
			{
				this["W"] = new PdfReal(value);
			}
		}

		public BorderStyle Style
		{
			get
			{
				PdfName s = this["S"] as PdfName;
				if(s != null)
				{
					// Finds the full enum name whose entry StringArrayFinder.Find matches to the
					// stored abbreviation, then parses that name.
					string[] styles = Enum.GetNames(typeof(BorderStyle));
					string matchingStyle = StringArrayFinder.Find(styles, s.Name);
					return (BorderStyle)Enum.Parse(typeof(BorderStyle), matchingStyle);
				}
				else
				{
					// A missing S entry reads as Solid.
					return BorderStyle.Solid;
				}
			}
			set
			{
				// Only the first letter of the enum name is stored; Solid becomes "S".
				this["S"] = new PdfName(value.ToString().Substring(0,1));
			}
		}

		public LineDashPattern DashPattern
		{
			get
			{
				return this["D"] as LineDashPattern;
			}
			set
			{
				this["D"] = value;
			}
		}
	}

}
