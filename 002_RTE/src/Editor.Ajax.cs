using System.Web.UI;

namespace RTE
{
	/// <summary>
	/// The editor's AJAX side: it registers with RTEAjax, which writes the client data and runs
	/// the [RTEAjaxMethod] methods below (after the licence check in RTEAjax.Invoke).
	/// </summary>
	public partial class Editor
	{
		partial void RegisterAjax()
		{
			RTEAjax.Register(this);
		}

		partial void WriteAjaxScript(HtmlTextWriter writer)
		{
			if (Context != null && Page != null)
				RTEAjax.Instance.WriteScript(writer, "");
		}

		/// <summary>Cleans HTML pasted from Microsoft Word (paste modes PasteWord and ConfirmWord).</summary>
		[RTEAjaxMethod]
		public string CleanWordHTML(string html)
		{
			return EditorUtility.ConvertWordToHTML(html);
		}
	}
}
