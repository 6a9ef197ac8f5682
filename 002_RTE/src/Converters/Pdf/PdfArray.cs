/*
 * PdfArray keeps its items in an ArrayList and writes them in brackets. A space goes before an
 * item only when that item needs one. ParseIntegerArray turns bracketed text into integer items.
 * VisibilityExpression builds prefix arrays: an operator name comes first, followed by its
 * operands.
 */
using System;
using System.Collections;

namespace RTE.Converters.Pdf
{
	/// <summary>
	/// PDF array object. Based on System.Collections.ArrayList.
	/// </summary>
	public class PdfArray:PdfObject
	{
		public ArrayList Items;
		/// <summary>
		/// When false, Output writes the items without the enclosing brackets.
		/// </summary>
		internal bool writebrackets=true;

		public PdfArray()
		{
			Items=new ArrayList();
			// No leading space is needed because the array output begins with "[".
			needStartSeparator=false;
		}

		public void Clear()
		{
			Items.Clear();
		}

		public void Add(PdfObject pdfObj)
		{
			Items.Add(pdfObj);
		}

		
		public int Length
		{
			get
			{
				return Items.Count;
			}
		}

		public PdfObject this[int index]
		{
			get
			{
				return (PdfObject)Items[index];
			}
			set
			{
				Items[index]=value;
			}
		}


		public override void Output(PdfWriter  writer)
		{	
			if(writebrackets)
				writer.Write("[");

			bool first=true;
			foreach(PdfObject obj in Items)
			{
				// The first item never gets a space. Later items get one only if NeedSeparator is
				// true. An indirect page followed by a name writes "[5 0 R/Fit]", because names
				// need no leading space.
				if(first)first=false;
				else if(obj.NeedSeparator)
					writer.Write(" ");
				obj.OutputToObjectStream(writer);
			}

			if(writebrackets)
				writer.Write("]");
		}
		
		public static PdfArray ParseIntegerArray(string text)
		{
			// Returns null unless the text both starts with "[" and ends with "]".
			if(text.StartsWith("[")&&text.EndsWith("]"))
			{
				PdfArray array=new PdfArray();
				string inner=text.TrimStart('[').TrimEnd(']');
				// Splits on single spaces only, so "[1 2 3]" gives 1, 2 and 3. An empty part, from
				// "[]" or a doubled space, makes int.Parse throw.
				string[] parts=inner.Split(' ');
				foreach(string part in parts)
				{
					array.Add(new PdfInteger(int.Parse(part)));
				}
				return array;
			}
			else
				return null;
		}
		
	}

	internal class VisibilityExpression : PdfArray
	{
		/// <summary>
		/// Produces a two-element array: the Not name, then the one operand.
		/// </summary>
		public static VisibilityExpression Not(OptionaContent oc)
		{
			VisibilityExpression ve = new VisibilityExpression();
			ve.Items.Add(new PdfName("Not"));
			ve.Items.Add(oc);
			return ve;
		}

		public static VisibilityExpression Not(VisibilityExpression ve)
		{
			VisibilityExpression newVe = new VisibilityExpression();
			newVe.Items.Add(new PdfName("Not"));
			newVe.Items.Add(ve);
			return newVe;
		}

		/// <summary>
		/// Operands follow the operator name in the order given, giving an array such as [/And a
		/// b].
		/// </summary>
		public static VisibilityExpression And(params OptionaContent[] ocs)
		{
			VisibilityExpression ve = new VisibilityExpression();
			ve.Items.Add(new PdfName("And"));
			ve.Items.AddRange(ocs);
			return ve;
		}

		public static VisibilityExpression And(params VisibilityExpression[] ves)
		{
			VisibilityExpression ve = new VisibilityExpression();
			ve.Items.Add(new PdfName("And"));
			ve.Items.AddRange(ves);
			return ve;
		}

		public static VisibilityExpression Or(params OptionaContent[] ocs)
		{
			VisibilityExpression ve = new VisibilityExpression();
			ve.Items.Add(new PdfName("Or"));
			ve.Items.AddRange(ocs);
			return ve;
		}

		public static VisibilityExpression Or(params VisibilityExpression[] ves)
		{
			VisibilityExpression ve = new VisibilityExpression();
			ve.Items.Add(new PdfName("Or"));
			ve.Items.AddRange(ves);
			return ve;
		}
	}
}
