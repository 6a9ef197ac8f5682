using System;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using System.Web;
using System.Web.Hosting;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using RTE;

/// <summary>
/// Runs pages holding an Editor through the whole page life cycle in an ASP.NET application
/// domain (ApplicationHost) whose root is a temporary folder.
/// </summary>
public class PageHost : MarshalByRefObject
{
	public static PageHost Create(string dir)
	{
		string bin = Path.Combine(dir, "bin");
		Directory.CreateDirectory(bin);
		foreach (string dll in Directory.GetFiles(Path.GetDirectoryName(typeof(PageHost).Assembly.Location), "*.dll"))
			File.Copy(dll, Path.Combine(bin, Path.GetFileName(dll)), true);
		return (PageHost)ApplicationHost.CreateApplicationHost(typeof(PageHost), "/", dir);
	}

	/// <summary>GET (form null) or POST of the page; returns the response.</summary>
	public string Run(string pageType, string form, string query = "")
	{
		StringWriter output = new StringWriter();
		HttpContext context = new HttpContext(new Request(form, query, output));
		HttpContext.Current = context;
		IHttpHandler page = (IHttpHandler)Activator.CreateInstance(Type.GetType(pageType));
		page.ProcessRequest(context);
		context.Response.Flush();
		HttpContext.Current = null;
		return output.ToString();
	}

	/// <summary>Form fields of a postback of the given response, with the editor field and event.</summary>
	public static string PostBack(string response, string editorValue, string eventTarget)
	{
		Match vs = Regex.Match(response, "name=\"__VIEWSTATE\" id=\"__VIEWSTATE\" value=\"([^\"]*)\"");
		return "__VIEWSTATE=" + HttpUtility.UrlEncode(vs.Groups[1].Value) + "&__EVENTTARGET=" + eventTarget
			+ "&__EVENTARGUMENT=" + (eventTarget == "" ? "" : "save") + "&Editor1=" + HttpUtility.UrlEncode(HttpUtility.UrlEncode(editorValue));
	}

	private class Request : SimpleWorkerRequest
	{
		private byte[] _body;

		public Request(string form, string query, TextWriter output)
			: base("page.aspx", query, output)
		{
			if (form != null) _body = Encoding.ASCII.GetBytes(form);
		}

		public override string GetHttpVerbName() { return _body == null ? "GET" : "POST"; }
		public override byte[] GetPreloadedEntityBody() { return _body; }
		public override bool IsEntireEntityBodyIsPreloaded() { return true; }
		public override string GetKnownRequestHeader(int index)
		{
			if (_body != null && index == HeaderContentType) return "application/x-www-form-urlencoded";
			if (_body != null && index == HeaderContentLength) return _body.Length.ToString();
			return base.GetKnownRequestHeader(index);
		}
	}
}

/// <summary>An editor page as 001 uses it: the text is set on first load and read on Save.</summary>
public class EditorPage : Page
{
	protected Editor Editor1;

	protected override void OnInit(EventArgs e)
	{
		HtmlForm form = new HtmlForm();
		form.ID = "form1";
		Controls.Add(form);
		Editor1 = new Editor();
		Editor1.ID = "Editor1";
		form.Controls.Add(Editor1);
		Editor1.SaveButtonClick += delegate { Response.Write("[saved:" + Editor1.Text + "]"); };
		Editor1.TextChanged += delegate { Response.Write("[changed]"); };
		base.OnInit(e);
	}

	protected override void OnLoad(EventArgs e)
	{
		if (!IsPostBack) Editor1.Text = "<p>alt</p>";
		base.OnLoad(e);
	}
}

/// <summary>As StyleSheetEditor: LoadText in every load, SaveFile on Save.</summary>
public class StyleSheetPage : EditorPage
{
	protected override void OnLoad(EventArgs e)
	{
		Editor1.LoadText("~/styles/site.css");
		Editor1.SaveButtonClick += delegate { Editor1.SaveFile("~/styles/site.css"); };
	}
}
