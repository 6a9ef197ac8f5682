/*
 * Holds an annotation appearance either as one form stream stored under the SingleState key, or as
 * named states mapped to form streams. In single-state mode, Output writes only that stream or its
 * reference, with no dictionary around it.
 */
using System;

namespace RTE.Converters.Pdf
{
	internal class AppearanceSet : PdfDictionary
	{
		public bool IsSingleState = false;

		public AppearanceSet()
		{
		}

		public AppearanceSet(FormXObject appearanceStream)
		{
			this["SingleState"] = appearanceStream;
			IsSingleState = true;
		}

		public void Add(string appearanceState, FormXObject appearanceStream)
		{
			if(IsSingleState)
				throw new Exception("This a single state AppearanceSet.");
			this[appearanceState] = appearanceStream;
		}
		
		public override void Output(PdfWriter writer)
		{
			if(IsSingleState)
			{
				// A space is written first when the stream needs one, for example when it is
				// indirect and prints as "5 0 R".
				if (this["SingleState"].NeedSeparator)
					writer.Write(" ");
				this["SingleState"].OutputToObjectStream(writer);
			}
			else
			{
				base.Output (writer);
			}
		}
	}
}
