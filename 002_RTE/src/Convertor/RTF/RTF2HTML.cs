namespace RTE.Convertor.RTF
{
	/// <summary>
	/// Converts an RTF document into HTML (through the RtfPipe package), for Editor.LoadRTF.
	/// </summary>
	public class RTF2HTML
	{
		private string _html;

		public RTF2HTML(string rtf)
		{
			_html = RtfPipe.Rtf.ToHtml(rtf);
		}

		public string HTML
		{
			get { return _html; }
		}
	}
}
