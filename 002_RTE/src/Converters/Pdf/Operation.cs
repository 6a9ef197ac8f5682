/*
 * Holds one content-stream operator with at most one operand and writes it in PDF postfix form,
 * operand first.
 */
namespace RTE.Converters.Pdf
{
	/// <summary>
	/// Summary description for Operation.
	/// </summary>
	public class Operation
	{
		protected PdfObject Operand;
		protected string Operator;

		public Operation(string _operator)
		{
			Operator = _operator;
		}

		public Operation(string _operator, PdfObject _operand)
		{
			Operator = _operator;
			Operand = _operand;
		}

		/// <summary>
		/// The typed constructors wrap the value: int becomes PdfInteger, double PdfReal and string
		/// PdfName, so a string operand is written as a name, not as text.
		/// </summary>
		public Operation(string _operator, int value)
		{
			Operator = _operator;
			Operand = new PdfInteger(value);
		}

		public Operation(string _operator, double value)
		{
			Operator = _operator;
			Operand = new PdfReal(value);
		}

		public Operation(string _operator, string value)
		{
			Operator = _operator;
			Operand = new PdfName(value);
		}

		public void Output(PdfWriter writer)
		{
			if (Operand == null)
				writer.Write(Operator);
			else
			{
				// The operand uses its content-stream form, such as a matrix without brackets; a
				// space and the operator follow, and a separator ends every operation.
				Operand.OutputToContentStream(writer);
				writer.Write(" ");
				writer.Write(Operator);
			}
			writer.WriteSeparator();
		}
		
	}
}
