/*
 * Holds a run of text. EncodeToEntity decodes and re-encodes it, and when that changes the text it
 * stores the result in NewCode, which WriteHtmlCode and HTML2BBCode then use instead of RawCode.
 */
using System.Web;
using System.Text;

namespace RTE
{
	internal class FilterText : FilterNode
	{
		public string NewCode = null;

		public FilterText(string code)
		{
			RawCode = code;
		}

		public override void WriteHtmlCode(StringBuilder builder)
		{
			if (IsModified)
				builder.Append(NewCode);
			else
				builder.Append(RawCode);
		}

		public override void EncodeToEntity()
		{
			string dc, ec;

			dc = HtmlDecode(RawCode);
			ec = HtmlEncode(dc);

			if (ec != RawCode)
			{
				IsModified = true;
				NewCode = ec;
			}
		}
	}
}
