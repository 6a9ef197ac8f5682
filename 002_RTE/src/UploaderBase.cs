using System;
using System.Collections;
using System.ComponentModel;
using System.IO;
using System.Threading;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace RTE
{
	/// <summary>
	/// WebForms base of the uploader controls, the twin of MvcUploader. It renders the uploader
	/// script, a hidden field named UniqueID and the loader image that carries the settings. The
	/// script posts each chosen file to the page with the UseUploadModule query; the control
	/// answers that post itself: it validates the file with ValidateOption, stores and persists it
	/// and writes UploadOK or UploadError. Then the script posts the page back with the file GUIDs
	/// in the hidden field ("guid" or "guid:clientdata", separated by "/"), and the control raises
	/// FileUploaded for each and UploadCompleted for all of them.
	/// </summary>
	[DefaultEvent("FileUploaded")]
	[ParseChildren(true)]
	[PersistChildren(false)]
	public class UploaderBase : WebControl, IAjaxUploader, IPostBackDataHandler
	{
		private const string DefaultTempDirectory = "~/UploaderTemp";
		private UploaderProvider _provider;
		private UploaderValidateOption _validateOption = new UploaderValidateOption();
		private string[] _postedItems;

		public event UploaderEventHandler FileValidating;
		public event UploaderEventHandler FileUploaded;
		public event UploaderBatchEventHandler UploadCompleted;

		public UploaderBase() : base(HtmlTextWriterTag.Span)
		{
		}

		#region Properties

		private string GetViewState(string name, string def)
		{
			object x = ViewState[name];
			return x == null ? def : (string)x;
		}

		[DefaultValue("")]
		public virtual string InsertText
		{
			get { return GetViewState("InsertText", ""); }
			set { ViewState["InsertText"] = value; }
		}

		[DefaultValue(false)]
		public virtual bool MultipleFilesUpload
		{
			get { object x = ViewState["MultipleFilesUpload"]; return x != null && (bool)x; }
			set { ViewState["MultipleFilesUpload"] = value; }
		}

		/// <summary>The most files the control holds; -1 for no limit.</summary>
		[DefaultValue(-1)]
		public int MaxFilesLimit
		{
			get { object x = ViewState["MaxFilesLimit"]; return x == null ? -1 : (int)x; }
			set { ViewState["MaxFilesLimit"] = value; }
		}

		[DefaultValue(360)]
		public int ProgressPanelWidth
		{
			get { object x = ViewState["ProgressPanelWidth"]; return x == null ? 360 : (int)x; }
			set { ViewState["ProgressPanelWidth"] = value; }
		}

		[DefaultValue(""), TypeConverter(typeof(ControlIDConverter))]
		public string InsertButtonID
		{
			get { return GetViewState("InsertButtonID", ""); }
			set { ViewState["InsertButtonID"] = value; }
		}

		[DefaultValue(""), TypeConverter(typeof(ControlIDConverter))]
		public string ProgressCtrlID
		{
			get { return GetViewState("ProgressCtrlID", ""); }
			set { ViewState["ProgressCtrlID"] = value; }
		}

		[DefaultValue(""), TypeConverter(typeof(ControlIDConverter))]
		public string ProgressTextID
		{
			get { return GetViewState("ProgressTextID", ""); }
			set { ViewState["ProgressTextID"] = value; }
		}

		[DefaultValue(""), TypeConverter(typeof(ControlIDConverter))]
		public string CancelButtonID
		{
			get { return GetViewState("CancelButtonID", ""); }
			set { ViewState["CancelButtonID"] = value; }
		}

		/// <summary>
		/// Folder of the uploaded files (virtual or physical); the appSetting
		/// RTE.AjaxUploader.TempDirectory takes precedence.
		/// </summary>
		[DefaultValue(DefaultTempDirectory)]
		public string TempDirectory
		{
			get { return GetViewState("TempDirectory", DefaultTempDirectory); }
			set { ViewState["TempDirectory"] = value; }
		}

		/// <summary>The checks a posted file must pass: size, extensions, MIME types, content.</summary>
		[PersistenceMode(PersistenceMode.InnerProperty)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[NotifyParentProperty(true)]
		public UploaderValidateOption ValidateOption
		{
			get { return _validateOption; }
		}

		protected bool IsDesignMode
		{
			get { return DesignMode || Context == null; }
		}

		/// <summary>Whether the browser runs script; the uploader's output is script-driven.</summary>
		protected bool IsBrowserSupportUploadScript
		{
			get
			{
				HttpBrowserCapabilities caps = Context.Request.Browser;
				return caps == null || caps.EcmaScriptVersion.Major >= 1 || caps.Browser == "Unknown";
			}
		}

		#endregion

		#region Provider

		string IAjaxUploader.GetTempDirectory()
		{
			string dir = UploaderProject.GetTempDirectoryFromSetting();
			if (Util.IsNullOrEmpty(dir)) dir = TempDirectory;
			string path = Util.IsPhysicalPath(dir) ? dir : Context.Server.MapPath(dir);
			if (!Directory.Exists(path)) Directory.CreateDirectory(path);
			return dir;
		}

		/// <summary>
		/// Created on first use; disposed at unload, or by UploadModule at the end of the request.
		/// </summary>
		public UploaderProvider GetUploaderProvider()
		{
			if (_provider == null || _provider.IsDisposed)
			{
				_provider = UploaderProvider.CreateAndInit(Context, this, true);
				UploadModule.AddProviderToDispose(Context, _provider);
			}
			return _provider;
		}

		protected override void OnUnload(EventArgs e)
		{
			if (_provider != null && !_provider.IsDisposed) _provider.Dispose();
			base.OnUnload(e);
		}

		#endregion

		#region Upload

		/// <summary>
		/// Answers the script's file post addressed to this control, and ends the response.
		/// </summary>
		protected override void OnLoad(EventArgs e)
		{
			base.OnLoad(e);
			if (IsDesignMode || Context.Request.HttpMethod != "POST") return;
			if (Util.GetUploadParam(Context, "UseUploadModule") == null || Util.GetUploadParam(Context, "_Namespace") != "RTE") return;
			if (Util.GetUploadParam(Context, "UploaderID") != UniqueID) return;
			ProcessUploadRequest();
			Context.Response.End();
		}

		private void ProcessUploadRequest()
		{
			Guid guid = Guid.Empty;
			try
			{
				GetUploaderProvider().InternalMaintain();
				string filename, tempfile = null;
				int filesize;
				Stream stream = null;
				StreamManager sm = (StreamManager)Context.Items[typeof(StreamManager)];
				if (Context.Request.Files.Count > 0 && !Util.IsNullOrEmpty(Context.Request.Files[0].FileName))
				{
					HttpPostedFile file = Context.Request.Files[0];
					filename = file.FileName;
					filesize = file.ContentLength;
					stream = file.InputStream;
				}
				else if (sm != null && sm.HasFile)
				{
					filename = sm.FileName;
					filesize = sm.FileLength;
					tempfile = sm.TempFilePath;
				}
				else
				{
					UploadModule.WriteUploadNoFile(Context);
					return;
				}
				filename = Util.GetFileName(filename);
				ValidateFileInfo(filesize, filename);

				guid = Guid.NewGuid();
				UploaderProvider provider = GetUploaderProvider();
				if (tempfile != null) provider.Save(guid, filename, tempfile);
				else provider.Save(guid, filename, stream);
				ValidateOption.ValidateFileData(provider, guid);
				OnFileValidating(new UploaderEventArgs(this, guid, filename, filesize));
				provider.Persist(guid);
				UploadModule.WriteUploadOK(Context, guid, null);
			}
			catch (ThreadAbortException)
			{
				throw;
			}
			catch (Exception ex)
			{
				if (guid != Guid.Empty) GetUploaderProvider().Delete(guid);
				UploadModule.WriteUploadError(Context, ex, null);
			}
		}

		/// <summary>Same checks and error codes as MvcUploader.</summary>
		private void ValidateFileInfo(int filesize, string filename)
		{
			int maxkb = ValidateOption.GetMaxSizeKBWithConfig();
			if (maxkb > 0 && filesize > maxkb * 1024)
				throw new Exception("Error:TOOLARGE:" + filesize);
			if (!ValidateOption.MatchExtension(filename) || !ValidateOption.MatchRegExp(filename))
				throw new Exception("Error:INVALIDEXT");
			if (!ValidateOption.MatchMimeType(filename, null))
				throw new Exception("Error:INVALIDEXT");
			Util.ValidateShortName(filename);
		}

		/// <summary>
		/// Adds a file from code: stores and persists it, then raises FileUploaded.
		/// </summary>
		internal void Upload(int filesize, string filename, Stream stream)
		{
			Guid guid = Guid.NewGuid();
			UploaderProvider provider = GetUploaderProvider();
			provider.Save(guid, filename, stream);
			provider.Persist(guid);
			OnFileUploaded(new UploaderEventArgs(this, guid, filename, filesize));
		}

		/// <summary>Raised before a posted file is persisted; an exception refuses the file.</summary>
		protected virtual void OnFileValidating(UploaderEventArgs args)
		{
			if (FileValidating != null) FileValidating(this, args);
		}

		/// <summary>Raised on the postback for each file uploaded; the file is persisted.</summary>
		protected virtual void OnFileUploaded(UploaderEventArgs args)
		{
			if (FileUploaded != null) FileUploaded(this, args);
		}

		protected virtual void OnUploadCompleted(UploaderEventArgs[] args)
		{
			if (UploadCompleted != null) UploadCompleted(this, args);
		}

		/// <summary>The number of files the control already holds, for MaxFilesLimit.</summary>
		protected virtual int GetUploadedFileCount()
		{
			return 0;
		}

		bool IPostBackDataHandler.LoadPostData(string postDataKey, System.Collections.Specialized.NameValueCollection postCollection)
		{
			string value = postCollection[postDataKey];
			_postedItems = Util.IsNullOrEmpty(value) ? null : value.Split(new char[] { '/' }, StringSplitOptions.RemoveEmptyEntries);
			return _postedItems != null;
		}

		void IPostBackDataHandler.RaisePostDataChangedEvent()
		{
			ArrayList list = new ArrayList();
			foreach (string item in _postedItems)
			{
				int p = item.IndexOf(':');
				UploaderEventArgs args = new UploaderEventArgs(this, new Guid(p == -1 ? item : item.Substring(0, p)));
				if (p != -1) args.ClientData = HttpUtility.UrlDecode(item.Substring(p + 1));
				args.EnsurePersisted();
				OnFileUploaded(args);
				list.Add(args);
			}
			OnUploadCompleted((UploaderEventArgs[])list.ToArray(typeof(UploaderEventArgs)));
		}

		#endregion

		#region Render

		internal void InternalRenderDesignMode(HtmlTextWriter writer)
		{
			RenderDesignMode(writer);
		}

		protected virtual void RenderDesignMode(HtmlTextWriter writer)
		{
			writer.Write(HttpUtility.HtmlEncode(InsertText));
		}

		/// <summary>
		/// Writes the control's ClientID (looked up here first, then in the naming container) as
		/// attribute buttonName of the loader tag.
		/// </summary>
		protected virtual void AddControlIDToAttribute(HtmlTextWriter writer, string browseid, string buttonName)
		{
			if (Util.IsNullOrEmpty(browseid)) return;
			Control c = FindControl(browseid);
			if (c == null && NamingContainer != null) c = NamingContainer.FindControl(browseid);
			writer.AddAttribute(buttonName, c == null ? browseid : c.ClientID);
		}

		protected override void Render(HtmlTextWriter writer)
		{
			if (IsDesignMode)
			{
				RenderDesignMode(writer);
				return;
			}
			if (!IsBrowserSupportUploadScript) return;
			if (Page != null) Page.VerifyRenderingInServerForm(this);

			string handler = ResolveUrl(UploaderProject.GetResourceHandler(Context));
			writer.AddAttribute(HtmlTextWriterAttribute.Type, "text/javascript");
			writer.AddAttribute(HtmlTextWriterAttribute.Src, handler + "?type=script&_ver=");
			writer.RenderBeginTag(HtmlTextWriterTag.Script);
			writer.RenderEndTag();

			writer.AddAttribute(HtmlTextWriterAttribute.Type, "hidden");
			writer.AddAttribute(HtmlTextWriterAttribute.Id, ClientID);
			writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID);
			writer.AddAttribute("autocomplete", "off");
			writer.RenderBeginTag(HtmlTextWriterTag.Input);
			writer.RenderEndTag();

			UploaderSecurity security = new UploaderSecurity();
			security.TempDirectory = ((IAjaxUploader)this).GetTempDirectory();
			writer.AddAttribute(HtmlTextWriterAttribute.Id, ClientID + "_Loader");
			writer.AddAttribute("UniqueID", UniqueID);
			writer.AddAttribute("Namespace", "RTE");
			writer.AddAttribute("PageUpload", "1");
			writer.AddAttribute(HtmlTextWriterAttribute.Src, handler + "?type=file&file=continuous.gif");
			writer.AddAttribute("onload", "this.style.display='none';RTE_AjaxUploader_Initialize(this.id);");
			writer.AddAttribute("onerror", "this.onload()");
			writer.AddAttribute("ContextValue", security.CombineUploaderSecurity());
			if (!UploadModule.IsUploadModuleInstalled(Context)) writer.AddAttribute("UploadModuleNotInstall", "1");
			writer.AddAttribute("InsertText", InsertText);
			writer.AddAttribute("MultipleFilesUpload", MultipleFilesUpload ? "1" : "0");
			writer.AddAttribute("MaxFilesLimit", MaxFilesLimit.ToString());
			writer.AddAttribute("UploadedFileCount", GetUploadedFileCount().ToString());
			writer.AddAttribute("PanelWidth", ProgressPanelWidth.ToString());
			if (!Util.IsNullOrEmpty(ValidateOption.AllowedFileExtensions)) writer.AddAttribute("Extensions", ValidateOption.AllowedFileExtensions);
			if (Page != null) writer.AddAttribute("PostBackEventReference", Page.ClientScript.GetPostBackEventReference(this, ""));
			AddControlIDToAttribute(writer, InsertButtonID, "InsertButtonID");
			AddControlIDToAttribute(writer, ProgressCtrlID, "ProgressCtrlID");
			AddControlIDToAttribute(writer, ProgressTextID, "ProgressTextID");
			AddControlIDToAttribute(writer, CancelButtonID, "CancelButtonID");
			writer.RenderBeginTag(HtmlTextWriterTag.Img);
			writer.RenderEndTag();
		}

		#endregion
	}
}
