using System;

namespace RTE.Converters.Pdf
{
	/// <summary>
	/// Text rendering modes of the Tr operator.
	/// </summary>
	public class RenderMode
	{
		public static readonly RenderMode Fill = new RenderMode(0);
		public static readonly RenderMode Stroke = new RenderMode(1);
		public static readonly RenderMode FillStroke = new RenderMode(2);
		public static readonly RenderMode Invisible = new RenderMode(3);
		public static readonly RenderMode FillClip = new RenderMode(4);
		public static readonly RenderMode StrokeClip = new RenderMode(5);
		public static readonly RenderMode FillStrokeClip = new RenderMode(6);
		public static readonly RenderMode Clip = new RenderMode(7);

		private int value;

		private RenderMode(int value)
		{
			this.value = value;
		}

		public int Value
		{
			get { return value; }
		}
	}

	internal class ExportState : PdfDictionary
	{
		public static readonly ExportState ON = new ExportState(Switch.ON);
		public static readonly ExportState OFF = new ExportState(Switch.OFF);

		private ExportState(Switch value)
			: base()
		{
			Value = value;
		}

		public Switch Value
		{
			get
			{
				PdfName exportState = this["ExportState"] as PdfName;
				if(exportState != null)
					return (Switch)Enum.Parse(typeof(Switch), exportState.Name);
				return Switch.OFF;
			}
			set
			{
				this["ExportState"] = new PdfName(value.ToString());
			}
		}
	}

	/// <summary>
	/// An optional content group or membership dictionary, as an operand of a visibility expression.
	/// </summary>
	internal class OptionaContent : PdfDictionary
	{
		public OptionaContent(string type) : base(type)
		{
		}
	}

	internal static class StringArrayFinder
	{
		/// <summary>
		/// The first name that equals s or starts with it (so a one-letter code finds its name), or null.
		/// </summary>
		public static string Find(string[] names, string s)
		{
			foreach(string name in names)
				if(name == s)
					return name;
			foreach(string name in names)
				if(s.Length > 0 && name.StartsWith(s, StringComparison.Ordinal))
					return name;
			return null;
		}
	}
}
