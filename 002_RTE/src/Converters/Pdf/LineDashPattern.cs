/*
 * Formats a PDF dash array plus phase, the operand of the d operator.
 */
namespace RTE.Converters.Pdf
{
	/// <summary>
	/// LineDashPattern 的摘要说明。
	/// </summary>
	public class LineDashPattern : PdfObject
	{
		private int On;
		private int Off;
		private int Phase;

		public LineDashPattern(int on, int phase)
		{
			On = on;
			Off = on;
			Phase = phase;
		}

		public LineDashPattern(int on, int off, int phase)
		{
			On = on;
			Off = off;
			Phase = phase;
		}

		public override string ToString()
		{
			// Equal on and off lengths collapse to one element, so (3, 0) gives "[3] 0" and both
			// zero give "[] 0", a solid line; (2, 4, 1) gives "[2 4] 1".
			if (On==Off)
			{
				if (On==0)
				{//on=off=0, means draw solid line
					return "[] " + Phase;
				}

				return "[" + On + "] " + Phase;
			}
			return "[" + On + " " + Off + "] " + Phase;
		}

		public override void Output(PdfWriter writer)
		{
			writer.Write(this.ToString());
		}
	}
}
