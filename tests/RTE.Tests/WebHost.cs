/*
 * Gives each test a separate ASP.NET application in a temporary folder: WebHost writes its bin
 * folder and web.config, starts an application domain through ApplicationHost, and passes each
 * request to the Host object in that domain. Host runs the request through HttpRuntime with the
 * upload module in the pipeline. TestHandler, mapped to test.axd, picks a job from the query
 * string: the upload page, an image fragment, the file browser, or the MVC uploader calls.
 * UploadPage writes the control's events into the page so that a test can read them from the
 * response.
 */
using System;
using System.IO;
using System.Text;
using System.Web;
using System.Web.Hosting;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using RTE;

/// <summary>
/// An ASP.NET application of its own in a temp folder (web.config with UploadModule, bin with
/// RTE and this assembly), fed with requests through HttpRuntime.
/// </summary>
public sealed class WebHost : IDisposable
{
	/// <summary>
	/// A GUID in the folder name keeps instances apart.
	/// </summary>
	public readonly string Root = Path.Combine(Path.GetTempPath(), "rte-web-" + Guid.NewGuid().ToString("N"));
	readonly Host _host;

	public WebHost()
	{
		string bin = Path.Combine(Root, "bin");
		Directory.CreateDirectory(bin);
		// Both assemblies must be in bin so the new application domain can load the module, the
		// handler and Host.
		foreach (string dll in new[] { "RTE.dll", "RTE.Tests.dll" })
			File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, dll), Path.Combine(bin, dll));
		File.WriteAllText(Path.Combine(Root, "web.config"), @"<configuration><system.web>
  <httpModules><add name='RTEUploadModule' type='RTE.UploadModule, RTE'/></httpModules>
  <httpHandlers><add verb='*' path='test.axd' type='TestHandler, RTE.Tests'/></httpHandlers>
</system.web></configuration>");
		// The returned object is a proxy to a Host in the new domain, so each call crosses domains
		// by remoting.
		_host = (Host)ApplicationHost.CreateApplicationHost(typeof(Host), "/", Root);
	}

	/// <summary>Runs one request; returns the response body.</summary>
	public string Send(string verb, string path, string query, string contentType = null, byte[] body = null)
	{
		return _host.Process(verb, path, query, contentType, body);
	}

	public void Dispose()
	{
		// Any failure to delete is ignored, which leaves the folder behind.
		try { Directory.Delete(Root, true); } catch { }
	}

	public static byte[] Multipart(string boundary, string filename, string content)
	{
		// The body holds one file part named "file", ended by the closing boundary with two
		// trailing hyphens.
		return Encoding.UTF8.GetBytes("--" + boundary + "\r\nContent-Disposition: form-data; name=\"file\"; filename=\"" + filename
			+ "\"\r\nContent-Type: application/octet-stream\r\n\r\n" + content + "\r\n--" + boundary + "--\r\n");
	}
}

public class Host : MarshalByRefObject
{
	public string Process(string verb, string path, string query, string contentType, byte[] body)
	{
		StringWriter output = new StringWriter();
		// The whole pipeline runs, so the upload module sees the request before the handler does.
		HttpRuntime.ProcessRequest(new Request(path, query, output, verb, contentType, body));
		return output.ToString();
	}

	/// <summary>
	/// A null lease means the remoting object never expires, so a long test keeps a usable proxy.
	/// </summary>
	public override object InitializeLifetimeService() { return null; }

	class Request : SimpleWorkerRequest
	{
		readonly string _verb, _contentType;
		readonly byte[] _body;

		public Request(string page, string query, TextWriter output, string verb, string contentType, byte[] body)
			: base(page, query, output)
		{
			_verb = verb;
			_contentType = contentType;
			// A missing body becomes an empty one, so the length headers report 0.
			_body = body ?? new byte[0];
		}

		public override string GetHttpVerbName() { return _verb; }
		public override byte[] GetPreloadedEntityBody() { return _body; }
		public override int GetPreloadedEntityBodyLength() { return _body.Length; }
		public override int GetTotalEntityBodyLength() { return _body.Length; }
		public override bool IsEntireEntityBodyIsPreloaded() { return true; }

		public override string GetKnownRequestHeader(int index)
		{
			// The content type is null for requests sent without one.
			if (index == HeaderContentType) return _contentType;
			if (index == HeaderContentLength) return _body.Length.ToString();
			return base.GetKnownRequestHeader(index);
		}
	}
}

/// <summary>
/// The application's pages: job=page is a form with an UploadAttachments control (only .txt files),
/// job=mvc fetches a file through MvcUploader.GetUploadedFile, job=unpersist turns a stored file back into an upload,
/// job=draw makes an image editor fragment of the image at url.
/// </summary>
public class TestHandler : IHttpHandler
{
	public bool IsReusable { get { return false; } }

	public void ProcessRequest(HttpContext context)
	{
		if (context.Request.QueryString["job"] == "page")
		{
			((IHttpHandler)new UploadPage()).ProcessRequest(context);
			return;
		}
		if (context.Request.QueryString["job"] == "draw")
		{
			System.Drawing.Image image = new RTE.ImageEditor.Draw2dRoute().CreateFragmentImage(new RTE.ImageEditor.Draw2dParams(
				"g", context.Server.MapPath("~/"), "1", "img", 0, 0, 30, 30, 0, 0, 0, "", context.Request.QueryString["url"], "", "", 0));
			// The name of the colour at pixel (5, 5) is the whole response.
			context.Response.Write(((System.Drawing.Bitmap)image).GetPixel(5, 5).Name);
			return;
		}
		if (context.Request.QueryString["job"] == "files")
		{
			FileBrowser(context);
			return;
		}
		using (MvcUploader uploader = new MvcUploader(context))
		{
			// This is the same folder in which UploadTests counts the stored files.
			uploader.TempDirectory = "~/UploaderTemp";
			if (context.Request.QueryString["job"] == "unpersist")
			{
				string name; int size; bool persisted;
				Guid guid = new Guid(context.Request.QueryString["guid"]);
				// UnPersist runs before GetInfo, so persisted reports the state after it.
				uploader.GetUploaderProvider().UnPersist(guid);
				uploader.GetUploaderProvider().GetInfo(guid, out name, out size, out persisted);
				context.Response.Write(name + (persisted ? " persisted" : " uploading"));
				return;
			}
			// Any other job, mvc included, fetches the upload by its guid and writes an exception
			// as its type name and message.
			try
			{
				MvcUploadFile file = uploader.GetUploadedFile(new Guid(context.Request.QueryString["guid"]));
				context.Response.Write(file == null ? "no file" : "got " + file.FileName);
			}
			catch (Exception ex)
			{
				context.Response.Write(ex.GetType().Name + ": " + ex.Message);
			}
		}
	}
	/// <summary>
	/// Storage "docs" of ~/files.config: lists, renames a.txt, deletes it, and tries to delete a
	/// folder, which the configuration does not allow, and a file of the sibling folder DOCS; writes a line for each step.
	/// </summary>
	static void FileBrowser(HttpContext context)
	{
		ConfigFile config = ConfigFile.LoadConfigFile(context.Server.MapPath("~/files.config"));
		EditorWebFileProvider provider = new EditorWebFileProvider();
		// The first item of the files category is the docs storage of the configuration.
		EditorFileManager files = new EditorFileManager(context, config.GetAvailableItems("files")[0], provider);
		Action list = delegate
		{
			foreach (PathItem item in files.GetItems("/", GetItemOption.None))
				context.Response.Write(item.Name + (item.IsFolder ? "/ " : " "));
			context.Response.Write("\n");
		};
		list();
		files.RenameFile("/", "a.txt", "b.txt");
		list();
		files.DeleteFile("/", "b.txt");
		list();
		// Each refusal is written as the exception's message, which the file browser test
		// compares.
		try { files.DeleteFolder("/", "sub"); }
		catch (Exception ex) { context.Response.Write(ex.Message); }
		try { provider.LoadFile(provider.GetRootId(files.Storage), "../DOCS/x.txt"); }
		catch (Exception ex) { context.Response.Write("\n" + ex.Message); }
	}
}

class UploadPage : Page
{
	readonly StringBuilder _log = new StringBuilder();

	protected override void FrameworkInitialize()
	{
		// Controls are built here so the tree exists before post data and view state are loaded on
		// a postback.
		base.FrameworkInitialize();
		// Without the MAC check, the view state copied from the GET response is accepted on the
		// postback.
		EnableViewStateMac = false;
		HtmlForm form = new HtmlForm();
		form.ID = "form1";
		Controls.Add(form);
		UploadAttachments att = new UploadAttachments();
		att.ID = "att";
		att.ValidateOption.AllowedFileExtensions = "txt";
		att.FileUploaded += delegate(object s, UploaderEventArgs e) { _log.Append("uploaded:" + e.FileName + ";"); };
		att.AttachmentAdded += delegate(object s, AttachmentItemEventArgs e) { _log.Append("added:" + e.Item.FileName + ";"); };
		form.Controls.Add(att);
		Literal log = new Literal();
		// The log is written at PreRender, after the postback events have run.
		log.PreRender += delegate { log.Text = "<!--log " + _log + "-->"; };
		form.Controls.Add(log);
	}
}
