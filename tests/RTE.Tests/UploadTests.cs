/*
 * Runs the upload control and the file browser inside a WebHost application of their own, which is
 * created for each test class instance and deleted on Dispose. The upload test follows one path:
 * it fetches the page, posts files to the upload module, which stores them and answers with GUIDs,
 * then posts those GUIDs back to raise the control's events and finally reads a stored file
 * through the MVC uploader. The file browser test checks the handler's files job output line by
 * line.
 */
using System;
using System.IO;
using System.Text.RegularExpressions;
using Xunit;

public class UploadTests : IDisposable
{
	readonly WebHost _web = new WebHost();

	public void Dispose() { _web.Dispose(); }

	/// <summary>
	/// _UploadID=7 comes back as the first argument of UploadOK and UploadError.
	/// </summary>
	const string UploadQuery = "job=page&UseUploadModule=1&_Namespace=RTE&PageUpload=1&UploaderID=att&_UploadID=7";

	string Post(string filename, string content)
	{
		return _web.Send("POST", "test.axd", UploadQuery, "multipart/form-data; boundary=XyZ", WebHost.Multipart("XyZ", filename, content));
	}

	static string Field(string html, string name)
	{
		return Regex.Match(html, "name=\"" + name + "\" id=\"" + name + "\" value=\"([^\"]*)\"").Groups[1].Value;
	}

	[Fact]
	public void Files_posted_to_the_control_are_persisted_and_raise_its_events_on_postback()
	{
		string page = _web.Send("GET", "test.axd", "job=page"); 
		Assert.Contains("RTE_Uploader_Resource.axd?type=script", page);
		Assert.Contains("RTE_AjaxUploader_Initialize", _web.Send("GET", "RTE_Uploader_Resource.axd", "type=script"));

		Match ok1 = Regex.Match(Post("eins.txt", "erste Datei"), @"UploadOK\('7','([0-9a-f-]{36})'");
		Match ok2 = Regex.Match(Post("zwei.txt", new string((char)120, 300000)), @"UploadOK\('7','([0-9a-f-]{36})'");
		Assert.True(ok1.Success && ok2.Success);
		string refused = Post("bild.jpg", "kein Text");
		// The control allows only txt files, so the .jpg is refused with INVALIDEXT.
		Assert.Contains("UploadError('7'", refused);
		Assert.Contains("Error:INVALIDEXT", refused);

		string[] stored = Directory.GetFiles(Path.Combine(_web.Root, "UploaderTemp"));
		// Only the two accepted files are stored, each under a name that starts with persisted.
		Assert.Equal(2, stored.Length);
		Assert.All(stored, f => Assert.StartsWith("persisted.", Path.GetFileName(f)));

		string form = "__VIEWSTATE=" + Uri.EscapeDataString(Field(page, "__VIEWSTATE"))
			+ "&__EVENTTARGET=att&__EVENTARGUMENT=&att=" + ok1.Groups[1].Value + "%2F" + ok2.Groups[1].Value;
		string back = _web.Send("POST", "test.axd", "job=page", "application/x-www-form-urlencoded", System.Text.Encoding.ASCII.GetBytes(form));
		// Each file raises its upload event and then its attachment event, in posting order.
		Assert.Contains("<!--log uploaded:eins.txt;added:eins.txt;uploaded:zwei.txt;added:zwei.txt;-->", back);

		string mvc = _web.Send("GET", "test.axd", "job=mvc&guid=" + ok1.Groups[1].Value);
		Assert.Equal("RTELicenseException: Check RichTextEditor License Failed : License File Does Not Exist!", mvc);
		// After UnPersist, the stored file counts as an upload again.
		Assert.Equal("eins.txt uploading", _web.Send("GET", "test.axd", "job=unpersist&guid=" + ok1.Groups[1].Value));
	}
}

public class FileBrowserTests : IDisposable
{
	readonly WebHost _web = new WebHost();

	public void Dispose() { _web.Dispose(); }

	[Fact]
	public void The_provider_lists_renames_and_deletes_within_the_rights_of_the_configuration()
	{
		File.WriteAllText(Path.Combine(_web.Root, "files.config"), @"<rte>
  <category for='files'>
    <security name='Extensions'>*.txt</security>
    <storage id='docs'>
      <security name='StoragePath'>~/docs</security>
      <security name='AllowRenameFile'>true</security>
      <security name='AllowDeleteFile'>true</security>
    </storage>
  </category>
</rte>");
		string docs = Path.Combine(_web.Root, "docs");
		Directory.CreateDirectory(Path.Combine(docs, "sub"));
		Directory.CreateDirectory(Path.Combine(docs, "_thumbnails"));
		File.WriteAllText(Path.Combine(docs, "a.txt"), "Text");
		File.WriteAllText(Path.Combine(docs, "c.jpg"), "Bild");
		Directory.CreateDirectory(Path.Combine(_web.Root, "DOCS"));
		File.WriteAllText(Path.Combine(_web.Root, "DOCS", "x.txt"), "Nachbar");

		// Each line is one listing or message: the _thumbnails folder and c.jpg are hidden, a.txt
		// becomes b.txt and is then gone, and both the folder delete and the ../DOCS path are
		// refused.
		Assert.Equal("sub/ a.txt \nsub/ b.txt \nsub/ \nNot allowed to delete folders\nInvalid path", _web.Send("GET", "test.axd", "job=files"));
		Assert.True(Directory.Exists(Path.Combine(docs, "sub")));
		Assert.True(File.Exists(Path.Combine(docs, "c.jpg")));
	}
}
