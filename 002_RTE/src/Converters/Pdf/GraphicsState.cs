/*
 * Writes graphics-state operators into one content stream. Every setter appends its operator at
 * once instead of storing a value, so the properties are write-only and the order of assignment is
 * the order in the stream. Push and Pop emit q and Q, which must pair so that changes made between
 * them are undone.
 */
using System;

namespace RTE.Converters.Pdf
{
	/// <summary>
	/// Summary description for GraphicsState.
	/// </summary>
	public class GraphicsState
	{
		private PdfContentStream ContentStream;
		
		public GraphicsState(PdfContentStream contentstream)
		{
			if (contentstream == null) throw new NullReferenceException();
			this.ContentStream = contentstream;
		}

		private void Add(Operation operation)
		{
			this.ContentStream.Add(operation);
		}

		public void Push()
		{
			Add(new Operation("q"));
		}

		public void Pop()
		{
			this.Add(new Operation("Q"));
		}

		public TMatrix CTM
		{
			set 
			{
				// cm concatenates with the current matrix rather than replacing it, so successive
				// assignments compose, for example a translation followed by a scale.
				this.Add(new Operation("cm", value));
			}
		}

		//CN: set value>0
		public double LineWidth
		{
			set
			{
				Add(new Operation("w", value));
			}
		}

		public LineCapStyle LineCap
		{
			set
			{
				Add(new Operation("J", (int)value));
			}

		}

		public LineJoinStyle LineJoin
		{
			set
			{
				Add(new Operation("j", (int)value));
			}
		}

		public LineDashPattern LineDashPattern
		{
			set
			{
				Add(new Operation("d", value));
			}
		}

		//CN: set value>=1.0
		public double MiterLimit
		{
			set
			{
				Add(new Operation("M", value));
			}
		}

		public int Flatness
		{
			set
			{
				Add(new Operation("i", value));
			}
		}

		public ExtGraphicsState ExtGState
		{
			set
			{
				Add(new Operation("gs", value.ResourceKey));
			}
		}

		public RenderingIntent RenderingIntent
		{
			set
			{
				Add(new Operation("ri", value.ToString()));
			}
		}
	}
}
