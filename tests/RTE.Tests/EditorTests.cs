/*
 * Drives the Editor control in two ways: directly, by handing it form data through its postback
 * interface and reading Text, and through PageHost, which runs EditorPage and StyleSheetPage in an
 * ASP.NET application domain so that view state, events and rendering take part. The PageHost is
 * created on the first read of Host and shared by every test of the class. Post URL-encodes the
 * value once, as the client script does, while PageHost.PostBack builds a whole form body.
 */
using System;
using System.Collections.Specialized;
using System.IO;
using System.Web;
using System.Web.UI;
using RTE;
using Xunit;

public class EditorTests
{
	static Editor NewEditor()
	{
		// The editor is placed on a Page so that its UniqueID is "Editor1", the form key that Post
		// uses.
		Page page = new Page();
		Editor editor = new Editor();
		editor.ID = "Editor1";
		page.Controls.Add(editor);
		return editor;
	}

	/// <summary>Posts the hidden field as the client script fills it (URL-encoded content).</summary>
	static bool Post(Editor editor, string content)
	{
		NameValueCollection form = new NameValueCollection();
		form[editor.UniqueID] = HttpUtility.UrlEncode(content);
		// LoadPostData is called directly, without a request, and its result tells whether the
		// text changed.
		return ((IPostBackDataHandler)editor).LoadPostData(editor.UniqueID, form);
	}

	static string TempFile(string ext)
	{
		// The "N" format gives 32 hex digits without hyphens, and with ext "" the name is used as
		// a folder.
		return Path.Combine(Path.GetTempPath(), "rte-" + Guid.NewGuid().ToString("N") + ext);
	}

	static PageHost host;
	static string hostDir;

	static PageHost Host
	{
		get
		{
			if (host == null)
			{
				// hostDir is set only here, so code that reads it must read Host first, as the
				// stylesheet test does.
				hostDir = TempFile("");
				// StyleSheetPage reads and writes ~/styles/site.css, so this folder must exist in
				// the application root.
				Directory.CreateDirectory(Path.Combine(hostDir, "styles"));
				host = PageHost.Create(hostDir);
			}
			return host;
		}
	}

	[Fact]
	public void Page_renders_the_text_and_Save_posts_the_typed_html_back()
	{
		string get = Host.Run("EditorPage, RTE.Tests", null);
		Assert.Contains("><p>alt</p></div>", get);
		Assert.Contains("__doPostBack(&#39;Editor1&#39;,&#39;save&#39;)", get);

		// Posting with event target Editor1 raises TextChanged before SaveButtonClick, and the
		// saved text then replaces the first text in the output.
		string save = Host.Run("EditorPage, RTE.Tests", PageHost.PostBack(get, "<p>Hallo <b>Welt</b></p>", "Editor1"));
		Assert.Contains("[changed][saved:<p>Hallo <b>Welt</b></p>]", save);
		Assert.Contains("><p>Hallo <b>Welt</b></p></div>", save);

		// The same text is posted with no event target, so nothing changed against view state and
		// no save was asked for.
		string other = Host.Run("EditorPage, RTE.Tests", PageHost.PostBack(save, "<p>Hallo <b>Welt</b></p>", ""));
		Assert.DoesNotContain("[changed]", other);
		Assert.DoesNotContain("[saved", other);
	}

	[Fact]
	public void Ajax_call_of_an_editor_method_meets_the_licence_check()
	{
		string get = Host.Run("EditorPage, RTE.Tests", null);
		Assert.Contains("var RTEAjaxData={Controls:[\r\n\t{ClientID:'Editor1',UniqueID:'Editor1',Methods:[['CleanWordHTML',1]]}", get);

		// The arguments field carries the editor's own encoded argument format and is passed
		// unchanged.
		string form = "RTEAjaxInvoke_Control=Editor1&RTEAjaxInvoke_Method=CleanWordHTML&RTEAjaxInvoke_Arguments="
			+ HttpUtility.UrlEncode("-1arg t=-4string-4 v=-4x-4/-2");
		// The query flag RTEAjaxInvoke=1 turns the request into a call of the named method, and
		// the answer must be an exception element with no response element.
		string answer = Host.Run("EditorPage, RTE.Tests", form, "RTEAjaxInvoke=1");
		Assert.StartsWith("<ajax><exception t=\"RTE.RTELicenseException\"", answer);
		Assert.DoesNotContain("<response", answer);
	}

	[Fact]
	public void Posted_html_passes_the_filter()
	{
		Editor editor = NewEditor();
		// By default the body wrapper and the script are removed, and non-ASCII letters become
		// numeric entities: ü is 252 and ß is 223.
		Post(editor, "<html><body><p>Gr\u00fc\u00dfe<script>alert(1)</script></p></body></html>");
		Assert.DoesNotContain("script", editor.Text);
		Assert.DoesNotContain("body", editor.Text);
		Assert.Contains("Gr&#252;&#223;e", editor.Text);

		// With both switches changed, the script code stays and the letters are kept as
		// characters.
		editor.AllowScriptCode = true;
		editor.UseHTMLEntities = false;
		Post(editor, "<p>Gr\u00fc\u00dfe<script>alert(1)</script></p>");
		Assert.Contains("<script>", editor.Text);
		Assert.Contains("Gr\u00fc\u00dfe", editor.Text);
	}

	[Fact]
	public void BBCode_mode_posts_BBCode_back_as_html()
	{
		Editor editor = NewEditor();
		editor.RenderMode = RTERenderMode.BBCode;
		// Each BBCode tag maps to one element: a newline outside code becomes <br/>, both img
		// forms give the same tag, and code keeps its newline inside a fixed-size textarea.
		Post(editor, "[b]fett[/b]\n[img]bild.png[/img] [img=logo.png][/img][code]a\nb[/code]");
		Assert.Equal("<b>fett</b><br/><img src='bild.png'/> <img src='logo.png'/>"
			+ "<textarea class='ubb_tag_code' style='width:400px;height:240px;'>a\nb</textarea>", editor.Text);
	}

	[Fact]
	public void ConvertToXHTML_turns_posted_tag_soup_into_xhtml()
	{
		Editor editor = NewEditor();
		editor.ConvertToXHTML = true;
		// Upper-case tags, an unquoted attribute, unclosed <BR> and <img>, and </p> before </b>
		// each need a rewrite.
		Post(editor, "<P Class=x>Eins<BR>zwei <b>fett</p></b><div></div><img src=a.gif>");
		System.Xml.XmlDocument doc = new System.Xml.XmlDocument();
		// LoadXml throws unless the converted text is well formed once it is wrapped in a single
		// root.
		doc.LoadXml("<root>" + editor.Text + "</root>");
		Assert.Equal("<p class=\"x\">Eins<br />zwei <b>fett</b></p><div></div><img src=\"a.gif\" />", editor.Text);
	}

	[Fact]
	public void LoadRTF_shows_bold_and_paragraphs()
	{
		string path = TempFile(".rtf");
		File.WriteAllText(path, @"{\rtf1\ansi\ansicpg1252\deff0{\fonttbl{\f0 Arial;}}\f0\fs20 Erster {\b fetter} Absatz\par Zweiter Absatz\par}");
		Editor editor = NewEditor();
		editor.LoadRTF(path);
		File.Delete(path);
		// The pattern allows either bold tag and any attributes on the paragraphs.
		Assert.Matches("<p[^>]*>Erster <(strong|b)>fetter</(strong|b)> Absatz</p><p[^>]*>Zweiter Absatz</p>", editor.Text);
	}

	[Fact]
	public void SaveRTF_then_LoadRTF_gives_the_text_back()
	{
		string path = TempFile(".rtf");
		Editor editor = NewEditor();
		editor.Text = "<p>Sch\u00f6ne <b>Gr\u00fc\u00dfe</b></p><p>Zweite Zeile</p>";
		editor.SaveRTF(path);
		Editor other = NewEditor();
		other.LoadRTF(path);
		File.Delete(path);
		Assert.Matches("<p[^>]*>Sch\u00f6ne <(strong|b)>Gr\u00fc\u00dfe</(strong|b)></p><p[^>]*>Zweite Zeile</p>", other.Text);
	}

	[Fact]
	public void LoadText_on_postback_keeps_the_posted_text_and_SaveFile_writes_it()
	{
		PageHost h = Host;
		string css = Path.Combine(hostDir, "styles/site.css");
		File.WriteAllText(css, "a > b { color: red; }");
		string get = h.Run("StyleSheetPage, RTE.Tests", null);
		// The CSS is written into a textarea, so > is HTML-encoded in the GET response.
		Assert.Contains("a &gt; b { color: red; }</textarea>", get);

		// LoadText runs on every load, but the posted text still wins, and the Save handler writes
		// it to the file.
		h.Run("StyleSheetPage, RTE.Tests", PageHost.PostBack(get, "a > b { color: blue; }", "Editor1"));
		Assert.Equal("a > b { color: blue; }", File.ReadAllText(css));
	}
}
