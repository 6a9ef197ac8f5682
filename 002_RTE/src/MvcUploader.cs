/*
 * Runs the server side of a page-embedded file uploader. It keeps display and validation settings
 * as string attributes, renders a hidden input and a loader image that carry them to the browser,
 * and processes the upload and validation POSTs that come back. A caller creates one per request,
 * sets limits and calls PreProcessRequest once. For validation requests it then reads the file
 * through GetValidatingFile and answers with WriteValidationOK or WriteValidationError. A lazily
 * created provider stores files by Guid in a temp folder taken from configuration, the system temp
 * locations or TempDirectory.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.ComponentModel;
using System.IO;
using System.Text;
using System.Threading;
using System.Web;

namespace RTE
{
	public class MvcUploader : IAjaxUploader, IDisposable
	{
        /// <summary>
        /// App-relative default, mapped to a physical path by CreateAndCheckDirectory before use.
        /// </summary>
        private const string DefaultTempDirectory = "~/UploaderTemp";

        private HttpContext _context;
        private UploaderProvider _provider;
        private Guid _fileguid;

        /// <summary>
        /// Settings keyed by attribute name; Render writes each non-null entry as an HTML attribute
        /// of the loader image, so most properties below only read and write this table.
        /// </summary>
        private Hashtable _attrs = new Hashtable();
        private MvcUploaderScriptSource _scriptsource = MvcUploaderScriptSource.ScriptFile;
        private string _formname = "AjaxUploaderFiles";
        /// <summary>
        /// Advanced options, rendered with an AdvancedOption prefix in front of each key.
        /// </summary>
        private Hashtable aotable = new Hashtable();
        private string _folder = DefaultTempDirectory;
        /// <summary>
        /// Becomes true once TempDirectory is assigned, which stops the system temp folders from
        /// being tried before it.
        /// </summary>
        private bool _tempdirsetted = false;
        private bool _autousesystemp = true;
        private bool _checkdata = true;
        /// <summary>
        /// Set by Dispose and checked by GetUploaderProvider.
        /// </summary>
        internal bool _disposed = false;
        /// <summary>
        /// Guards PreProcessRequest against a second call, and lets CheckProcessed reject members
        /// that need its results.
        /// </summary>
        private bool _preprocessed = false;
        /// <summary>
        /// Set by PreProcessRequest: _isverify for a validation POST, _isaddonupload for an
        /// _Addon=upload POST, and _isiframemode when the validation carries its file in the
        /// request itself.
        /// </summary>
        private bool _isverify = false;
        private bool _isaddonupload = false;
        private bool _isiframemode = false;

        public HttpContext Context
        {
            get { return _context; }
        }

        /// <summary>
        /// Seeds the default attributes. The resource handler URL goes through ApplyAppPathModifier
        /// so that a cookieless session id is kept in it.
        /// </summary>
        public MvcUploader(HttpContext context)
        {
            if (context == null)
                throw new ArgumentNullException("context");
            _context = context;

            string handler = UploaderProject.GetResourceHandler(Context);
            handler = Context.Response.ApplyAppPathModifier(handler);

            Name = "AjaxUploaderFiles";
            SetAttribute("ResourceHandler", handler);
            SetAttribute("ShowProgressBar", "1");
            SetAttribute("ShowProgressInfo", "1");
            SetAttribute("UploadType", "Auto");
            SetAttribute("BarHeight", "20");
            SetAttribute("PanelWidth", "360");
            SetAttribute("InfoStyle", "padding-left:3px;font:normal 12px Tahoma;");
            SetAttribute("BorderStyle", "border:1px solid #444444;");
            SetAttribute("BarStyle", "Continuous");
            SetAttribute("InserText", "Upload a file");
            SetAttribute("CancelAllMsg", "Cancel all Uploads");
            SetAttribute("CancelUploadMsg", "Cancel upload");
            SetAttribute("FileTooLargeMsg", "{0} cannot be uploaded!\n\nFile size ({1}) is too large. The maximum file size allowed is set to: {2}.");
            SetAttribute("MaxFilesLimitMsg", "The maximum number of files allowed to be uploaded is set to {0}.");
            SetAttribute("WindowsDialogLimitMsg", "Unable to select so many files at once. The total file name length cannot exceed 32kb.");
            SetAttribute("UploadingMsg", "Uploading..");
        }

        public string Name
        {
            get { return _formname; }
            set { _formname = value; }
        }

        [Obsolete("Do not use .FormName , use .Name .", false)]
        public string FormName
        {
            get { return _formname; }
            set { _formname = value; }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        public string GetAttribute(string name)
        {
            // A missing key yields null, because the Hashtable indexer does not throw; callers
            // such as MaxSizeKB rely on that to fall back to defaults.
            return (string)_attrs[name];
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        public void SetAttribute(string name, string value)
        {
            _attrs[name] = value;
        }

        protected void SetAdvancedOption(string name, string value)
        {
            if (name == null)
                throw new ArgumentNullException("name");
            aotable[name] = value;
        }

        protected string GetAdvancedOption(string name)
        {
            if (name == null)
                throw new ArgumentNullException("name");
            return aotable[name] as string;
        }

        /// <summary>
        /// The enum overload stores under the member name, so it shares entries with the protected
        /// string overload whenever the strings match.
        /// </summary>
        public void SetAdvancedOption(UploaderAdvancedOption name, string value)
        {
            aotable[name.ToString()] = value;
        }

        public string GetAdvancedOption(UploaderAdvancedOption name)
        {
            return aotable[name.ToString()] as string;
        }

        public string UploadUrl
        {
            get { return GetAttribute("UploadUrl"); }
            set { SetAttribute("UploadUrl", value); }
        }

        public string PostBackEventReference
        {
            get { return GetAttribute("PostBackEventReference"); }
            set { SetAttribute("PostBackEventReference", value); }
        }

        public string ResourceHandler
        {
            get { return GetAttribute("ResourceHandler"); }
            set { SetAttribute("ResourceHandler", value); }
        }

        /// <summary>
        /// Assigning any value, even the default, makes InternalGetTempDirectory skip the system
        /// temp folders.
        /// </summary>
        public string TempDirectory
        {
            get { return _folder; }
            set
            {
                _folder = value;
                _tempdirsetted = true;
            }
        }

        public bool AutoUseSystemTempFolder
        {
            get { return _autousesystemp; }
            set { _autousesystemp = value; }
        }

        /// <summary>
        /// Virtual paths are mapped with Server.MapPath. A failed create returns false instead of
        /// throwing, and a folder that already exists must still pass the write-permission check.
        /// </summary>
        private bool CreateAndCheckDirectory(string folder)
        {
            if (!Util.IsPhysicalPath(folder))
                folder = Context.Server.MapPath(folder);

            if (!Directory.Exists(folder))
            {
                try
                {
                    Directory.CreateDirectory(folder);
                }
                catch (Exception)
                {
                    return false;
                }
            }

            return Util.CheckWritePermission(folder);
        }

		#region 辅助方法

        /// <summary>
        /// Tries the configured setting first and throws if it is set but not writable. Next, only
        /// when AutoUseSystemTempFolder is on and TempDirectory was never assigned, it tries an
        /// AjaxUploaderTemp folder under the system temp path, then under WINDIR\TEMP. Last comes
        /// TempDirectory, which throws if not writable. With defaults and a writable system temp,
        /// the result is Path.GetTempPath() combined with AjaxUploaderTemp.
        /// </summary>
        internal string InternalGetTempDirectory()
        {
            // Called for its side effect: it throws after Dispose and creates the provider on
            // first use.
            GetUploaderProvider();

            //Get save directory from setting
            string httpsys;

            httpsys = UploaderProject.GetTempDirectoryFromSetting();
            if (!Util.IsNullOrEmpty(httpsys))
            {
                if (CreateAndCheckDirectory(httpsys))
                {
                    return httpsys;
                }
                else
                    throw new ArgumentException("Unable to write to folder:" + httpsys + ".  Please change the permissions of this folder or specify a temporary folder using TempDirectory property or setting temporary file location in web.config.");
            }

            if (AutoUseSystemTempFolder && !_tempdirsetted)
            {
                string temp;
                try
                {
                    temp = Path.Combine(Path.GetTempPath(), "AjaxUploaderTemp");
                    if (CreateAndCheckDirectory(temp))
                        return temp;
                }
                catch (System.Security.SecurityException)
                {
                }
                try
                {
                    string windir = null;
                    try
                    {
                        windir = Environment.GetEnvironmentVariable("WINDIR");
                    }
                    catch
                    {
                    }
                    if (windir != null)
                    {
                        temp = Path.Combine(windir, @"TEMP\AjaxUploaderTemp");
                        if (CreateAndCheckDirectory(temp))
                            return temp;
                    }
                }
                catch (System.Security.SecurityException)
                {
                }
            }

            httpsys = TempDirectory;
            if (CreateAndCheckDirectory(httpsys))
            {
                return httpsys;
            }
            throw new ArgumentException("Unable to write to folder:" + TempDirectory + ".  Please change the permissions of this folder or specify a temporary folder using TempDirectory property or setting temporary file location in web.config.");

        }

		#endregion

        /// <summary>
        /// -1 when unset, meaning no limit; ValidateFileInfo checks the size only when this is
        /// positive. A non-numeric attribute makes int.Parse throw FormatException.
        /// </summary>
        public int MaxSizeKB
        {
            get
            {
                string value = GetAttribute("MaxSizeKB");
                if (value != null)
                    return int.Parse(value);
                return -1;
            }
            set { SetAttribute("MaxSizeKB", value.ToString()); }
        }

        /// <summary>
        /// Splits on comma, semicolon or pipe, drops empty parts and lowercases the rest;
        /// 'JPG;;png|Gif' becomes 'jpg,png,gif'.
        /// </summary>
        private static string NormalizeList(string value)
        {
            string[] parts = value.Split(new char[] { ',', ';', '|' });
            StringBuilder sb = new StringBuilder();
            foreach (string part in parts)
            {
                if (part.Length == 0)
                    continue;
                if (sb.Length != 0)
                    sb.Append(",");
                sb.Append(part.ToLower());
            }
            return sb.ToString();
        }

        public string AllowedFileExtensions
        {
            get { return GetAttribute("Extensions"); }
            set
            {
                if (Util.IsNullOrEmpty(value))
                {
                    SetAttribute("Extensions", value);
                }
                else
                {
                    // Spaces, tabs, asterisks and dots are stripped before normalizing, so '*.JPG,
                    // *.png' becomes 'JPG,png' and is stored as 'jpg,png'.
                    value = value.Replace(" ", "").Replace("\t", "").Replace("*", "").Replace(".", "");
                    SetAttribute("Extensions", NormalizeList(value));
                }
            }
        }

        public bool EnableMimetypeChecking
        {
            get { return _checkdata; }
            set { _checkdata = value; }
        }

        public string AllowedFileMimeTypes
        {
            get { return GetAttribute("MimeTypes"); }
            set
            {
                if (Util.IsNullOrEmpty(value))
                {
                    SetAttribute("MimeTypes", value);
                }
                else
                {
                    // Unlike extensions, mime types keep spaces and dots; only splitting, dropping
                    // empty parts and lowercasing apply.
                    SetAttribute("MimeTypes", NormalizeList(value));
                }
            }
        }

        public string ButtonOnClickScript
        {
            get { return GetAttribute("ButtonOnClickScript"); }
            set { SetAttribute("ButtonOnClickScript", value); }
        }

        public string CancelAllMsg
        {
            get { return GetAttribute("CancelAllMsg"); }
            set { SetAttribute("CancelAllMsg", value); }
        }

        public string CancelUploadMsg
        {
            get { return GetAttribute("CancelUploadMsg"); }
            set { SetAttribute("CancelUploadMsg", value); }
        }

        public string UploadProcessingMsg
        {
            get { return GetAttribute("UploadProcessingMsg"); }
            set { SetAttribute("UploadProcessingMsg", value); }
        }

        public string FileTooLargeMsg
        {
            get { return GetAttribute("FileTooLargeMsg"); }
            set { SetAttribute("FileTooLargeMsg", value); }
        }

        public string MaxFilesLimitMsg
        {
            get { return GetAttribute("MaxFilesLimitMsg"); }
            set { SetAttribute("MaxFilesLimitMsg", value); }
        }

        public string WindowsDialogLimitMsg
        {
            get { return GetAttribute("WindowsDialogLimitMsg"); }
            set { SetAttribute("WindowsDialogLimitMsg", value); }
        }

        public string FileTypeNotSupportMsg
        {
            get { return GetAttribute("FileTypeNotSupportMsg"); }
            set { SetAttribute("FileTypeNotSupportMsg", value); }
        }

        public string UploadingMsg
        {
            get { return GetAttribute("UploadingMsg"); }
            set { SetAttribute("UploadingMsg", value); }
        }

        public string FlashWarningImage
        {
            get { return GetAttribute("FlashWarningImage"); }
            set { SetAttribute("FlashWarningImage", value); }
        }

        public string FlashUploadPage
        {
            get { return GetAttribute("FlashUploadPage"); }
            set { SetAttribute("FlashUploadPage", value); }
        }

        public string DialogFilter
        {
            get { return GetAttribute("DialogFilter"); }
            set { SetAttribute("DialogFilter", value); }
        }

        public string DialogAccept
        {
            get { return GetAttribute("DialogAccept"); }
            set { SetAttribute("DialogAccept", value); }
        }

        public string ProgressTextTemplate
        {
            get { return GetAttribute("ProgressTextTemplate"); }
            set { SetAttribute("ProgressTextTemplate", value); }
        }

        /// <summary>
        /// Stored as '1' or '0'; a missing or any other value reads as false, and the same holds
        /// for the other boolean properties below.
        /// </summary>
        public bool ShowProgressBar
        {
            get { return GetAttribute("ShowProgressBar") == "1"; }
            set { SetAttribute("ShowProgressBar", value ? "1" : "0"); }
        }

        public bool ShowProgressInfo
        {
            get { return GetAttribute("ShowProgressInfo") == "1"; }
            set { SetAttribute("ShowProgressInfo", value ? "1" : "0"); }
        }

        public UploadCursor UploadCursor
        {
            get
            {
                string value = GetAttribute("UploadCursor");
                // A missing attribute gives Auto; an unrecognized name makes Enum.Parse throw.
                return value == null ? RTE.UploadCursor.Auto : (UploadCursor)Enum.Parse(typeof(UploadCursor), value);
            }
            set { SetAttribute("UploadCursor", value.ToString()); }
        }

        public UploadType UploadType
        {
            // There is no null fallback here; the constructor default 'Auto' keeps this readable,
            // and a null attribute makes Enum.Parse throw ArgumentNullException.
            get { return (UploadType)Enum.Parse(typeof(UploadType), GetAttribute("UploadType")); }
            set { SetAttribute("UploadType", value.ToString()); }
        }

        public string UploadTypePriority
        {
            get { return GetAttribute("UploadTypePriority"); }
            set { SetAttribute("UploadTypePriority", value); }
        }

        public bool ManualStartUpload
        {
            get { return GetAttribute("ManualStartUpload") == "1"; }
            set { SetAttribute("ManualStartUpload", value ? "1" : "0"); }
        }

        public bool ShowFrameBrowseButton
        {
            get { return GetAttribute("ShowFrameBrowseButton") == "1"; }
            set { SetAttribute("ShowFrameBrowseButton", value ? "1" : "0"); }
        }

        public bool MultipleFilesUpload
        {
            get { return GetAttribute("MultipleFilesUpload") == "1"; }
            set { SetAttribute("MultipleFilesUpload", value ? "1" : "0"); }
        }

        /// <summary>
        /// -1 when unset; this and the other integer properties below parse on every read and throw
        /// FormatException on a non-numeric attribute.
        /// </summary>
        public int MaxFilesLimit
        {
            get
            {
                string value = GetAttribute("MaxFilesLimit");
                if (value == null)
                    return -1;
                return int.Parse(value);
            }
            set { SetAttribute("MaxFilesLimit", value.ToString()); }
        }

        public int NumFilesShowCancelAll
        {
            get
            {
                string value = GetAttribute("NumFilesShowCancelAll");
                if (value == null)
                    return 2;
                return int.Parse(value);
            }
            set { SetAttribute("NumFilesShowCancelAll", value.ToString()); }
        }

        /// <summary>
        /// Backed by the PanelWidth attribute, which the constructor seeds with 360, the same value
        /// as the fallback.
        /// </summary>
        public int ProgressPanelWidth
        {
            get
            {
                string value = GetAttribute("PanelWidth");
                if (value == null)
                    return 360;
                return int.Parse(value);
            }
            set { SetAttribute("PanelWidth", value.ToString()); }
        }

        public int ProgressBarHeight
        {
            get
            {
                string value = GetAttribute("BarHeight");
                if (value == null)
                    return 20;
                return int.Parse(value);
            }
            set { SetAttribute("BarHeight", value.ToString()); }
        }

        public string ProgressInfoStyle
        {
            get { return GetAttribute("InfoStyle"); }
            set { SetAttribute("InfoStyle", value); }
        }

        public ProgressBarType ProgressBarStyle
        {
            // Like UploadType, relies on the constructor seeding BarStyle with Continuous.
            get { return (ProgressBarType)Enum.Parse(typeof(ProgressBarType), GetAttribute("BarStyle")); }
            set { SetAttribute("BarStyle", value.ToString()); }
        }

        public string ProgressBarBackgroundImage
        {
            get { return GetAttribute("BgImage"); }
            set { SetAttribute("BgImage", value); }
        }

        public string ProgressBarBorderStyle
        {
            get { return GetAttribute("BorderStyle"); }
            set { SetAttribute("BorderStyle", value); }
        }

        public string ProgressPicture
        {
            get { return GetAttribute("ProgressPicture"); }
            set { SetAttribute("ProgressPicture", value); }
        }

        public string InsertText
        {
            get { return GetAttribute("InsertText"); }
            set { SetAttribute("InsertText", value); }
        }

        public string InputboxCSSText
        {
            get { return GetAttribute("InputboxCSSText"); }
            set { SetAttribute("InputboxCSSText", value); }
        }

        public string InsertButtonID
        {
            get { return GetAttribute("InsertButtonID"); }
            set { SetAttribute("InsertButtonID", value); }
        }

        public string CancelButtonID
        {
            get { return GetAttribute("CancelButtonID"); }
            set { SetAttribute("CancelButtonID", value); }
        }

        public string ProgressTextID
        {
            get { return GetAttribute("ProgressTextID"); }
            set { SetAttribute("ProgressTextID", value); }
        }

        public string ProgressCtrlID
        {
            get { return GetAttribute("ProgressCtrlID"); }
            set { SetAttribute("ProgressCtrlID", value); }
        }

        /// <summary>
        /// With ScriptFile, Render writes a script tag. With any other value, the loader image's
        /// onload fetches and evals the script.
        /// </summary>
        public MvcUploaderScriptSource ScriptSource
        {
            get { return _scriptsource; }
            set { _scriptsource = value; }
        }

        /// <summary>
        /// Hides the loader image, makes sure the client script is loaded, then initializes using
        /// the image's own id.
        /// </summary>
        private string GetInitializeScript()
        {
            // This text goes inside a single-quoted onload attribute, so quotes are written as
            // entities: &quot; here and &#39; in the loader code.
            string hide = "this.style.display=&quot;none&quot; ; ";
            string init = "RTE_AjaxUploader_Initialize(this.id);";
            string load = GetEncodeXmlHttpLoadCode();
            return hide + load + init;
        }

        private string GetEncodeXmlHttpLoadCode()
        {
            // Fetches the client script synchronously and evals it only when the initializer is
            // not yet defined, which covers ScriptSource values that skip the script tag. The URL
            // is built with "&amp;" before HtmlEncode runs, so the literal ends up double-encoded
            // in the attribute.
            return HttpUtility.HtmlEncode("if(!window.RTE_AjaxUploader_Initialize){var xh=window.XMLHttpRequest?new XMLHttpRequest():new ActiveXObject('Microsoft.XMLHttp');xh.open('GET','" + ResourceHandler + "?type=script&amp;_ver=',false);xh.send('');eval(xh.responseText)}").Replace("'", "&#39;");
        }

        /// <summary>
        /// Needs UploadUrl set. It writes an optional script tag, a hidden input whose id and name
        /// are Name, and a loader img whose onload runs the initializer. Its onerror calls onload,
        /// so initialization also happens when the image fails to load.
        /// </summary>
        public void Render(TextWriter writer)
        {
            if (writer == null)
                throw new ArgumentNullException("writer");
            if (Util.IsNullOrEmpty(UploadUrl))
                throw new Exception("Must set the UploadUrl before Render contents");

            string handler = ResourceHandler;

            if (_scriptsource == MvcUploaderScriptSource.ScriptFile)
            {
                writer.Write("<script type='text/javascript' src='");
                HttpUtility.HtmlEncode(handler, writer);
                writer.Write("?type=script&amp;_ver='></");
                writer.Write("script>");
            }

            writer.Write("<input type='hidden' id='");
            HttpUtility.HtmlEncode(Name, writer);
            writer.Write("' name='");
            HttpUtility.HtmlEncode(Name, writer);
            writer.Write("' autocomplete='off' />");

            writer.Write("<img");
            writer.Write(" id='");
            HttpUtility.HtmlEncode(Name, writer);
            writer.Write("_Loader'");
            writer.Write(" UniqueID='");
            HttpUtility.HtmlEncode(Name, writer);
            writer.Write("'");
            writer.Write(" Namespace='RTE' PageUpload='1'");
            writer.Write(" src='");
            HttpUtility.HtmlEncode(handler, writer);
            writer.Write("?type=file&amp;file=continuous.gif'");
            writer.Write(" onload='" + GetInitializeScript() + "'");
            writer.Write(" onerror='this.onload()'");

            // The temp directory is resolved during rendering, so an unwritable folder makes
            // Render throw ArgumentException; the folder reaches the client inside the
            // ContextValue attribute.
            UploaderSecurity security = new UploaderSecurity();
            security.TempDirectory = InternalGetTempDirectory();
            writer.Write(" ContextValue='");
            writer.Write(security.CombineUploaderSecurity());
            writer.Write("'");

            // Flags pages whose application has no upload module, using
            // UploadModule.IsUploadModuleInstalled.
            bool moduleInstalled = UploadModule.IsUploadModuleInstalled(Context);
            if (!moduleInstalled)
            {
                writer.Write(" UploadModuleNotInstall='1'");
            }

            string key, value;
            // Hashtable order is not fixed, so attribute order in the output can vary; keys are
            // written as they are and only values are HTML-encoded.
            foreach (object attrKey in _attrs.Keys)
            {
                key = (string)attrKey;
                value = (string)_attrs[key];
                if (value != null)
                {
                    writer.Write(" ");
                    writer.Write(key);
                    writer.Write("=\"");
                    HttpUtility.HtmlEncode(value, writer);
                    writer.Write("\"");
                }
            }
            // Option values that are not strings are skipped by the as cast, the same as null
            // values.
            foreach (object optionKey in aotable.Keys)
            {
                key = (string)optionKey;
                value = aotable[key] as string;
                if (value != null)
                {
                    writer.Write(" ");
                    writer.Write("AdvancedOption" + key);
                    writer.Write("=\"");
                    HttpUtility.HtmlEncode(value, writer);
                    writer.Write("\"");
                }
            }
            writer.Write("/>");
        }

        /// <summary>
        /// Renders into a StringWriter and returns the markup; throws under the same conditions as
        /// Render(TextWriter).
        /// </summary>
        public string Render()
        {
            StringWriter sw = new StringWriter();
            Render(sw);
            return sw.ToString();
        }

        string IAjaxUploader.GetTempDirectory()
        {
            return InternalGetTempDirectory();
        }

        /// <summary>
        /// Created on first use and cached until Dispose; after Dispose each call throws
        /// ObjectDisposedException, which also blocks MvcUploadFile operations.
        /// </summary>
        public UploaderProvider GetUploaderProvider()
        {
            if (_disposed)
                throw new ObjectDisposedException("MvcUploader have disposed");
            if (_provider == null)
                _provider = UploaderProvider.CreateAndInit(Context, this, true);
            return _provider;
        }

        /// <summary>
        /// A second call does nothing more, because the provider has already been released and set
        /// to null.
        /// </summary>
        public void Dispose()
        {
            _disposed = true;
            if (_provider != null)
            {
                _provider.Dispose();
                _provider = null;
            }
        }

        /// <summary>
        /// A collection stored in Context.Items under this key takes precedence over the request's
        /// own query string.
        /// </summary>
        private NameValueCollection QueryString
        {
            get
            {
                NameValueCollection qs = (NameValueCollection)Context.Items["RTE.AjaxUploader.QueryString"];
                if (qs != null)
                    return qs;
                return Context.Request.QueryString;
            }
        }

        /// <summary>
        /// Treats the request as an upload only for a POST whose query string has UseUploadModule
        /// set, _Namespace=RTE and PageUpload=1. For any other request it returns with every mode
        /// flag false, so IsValidationRequest reads false. A second call throws.
        /// </summary>
        public void PreProcessRequest()
        {
            if (_preprocessed)
                throw new Exception("Do not call this method twice!");
            _preprocessed = true;

            if (Context.Request.HttpMethod != "POST")
                return;
            if (Util.IsNullOrEmpty(QueryString["UseUploadModule"]))
                return;
            if (QueryString["_Namespace"] != "RTE")
                return;
            if (QueryString["PageUpload"] != "1")
                return;

            // Provider maintenance runs only for recognized upload requests, before the file is
            // handled.
            GetUploaderProvider().InternalMaintain();

            // _Addon=upload marks an add-on upload. Any other _Addon value, or none, marks
            // validation, and a missing or empty _Addon means the file sits in this request. A
            // non-empty _Addon other than upload therefore runs ProcessAddonVerify.
            if (QueryString["_Addon"] == "upload")
            {
                _isaddonupload = true;
            }
            else
            {
                _isverify = true;
                _isiframemode = Util.IsNullOrEmpty(QueryString["_Addon"]);
            }

            try
            {
                if (_isaddonupload)
                {
                    ProcessAddonUpload();
                }
                else if (_isiframemode)
                {
                    ProcessIFrameUpload();
                }
                else if (_isverify)
                {
                    ProcessAddonVerify();
                }
                else
                {
                    throw new Exception("Unknown condition at PreProcessRequest");
                }

                // The stored data is checked against the options only for validation requests,
                // after the file has been saved or found.
                if (_isverify)
                {
                    CreateValidateOption().ValidateFileData(GetUploaderProvider(), _fileguid);
                }
            }
            catch (ThreadAbortException)
            {
                throw;
            }
            catch (Exception ex)
            {
                // Any other failure, including the Error:TOOLARGE and Error:INVALIDEXT codes from
                // ValidateFileInfo and a malformed _AddonGuid, is written as an upload error, and
                // the response ends.
                UploadModule.WriteUploadError(Context, ex, null);
                Context.Response.End();
            }
        }

        /// <summary>
        /// Uses the first posted file in Request.Files when it has a name. Otherwise it falls back
        /// to a StreamManager in Context.Items, whose data already sits in a temp file. If neither
        /// has a file it writes an error and ends the response.
        /// </summary>
        private void ProcessIFrameUpload()
        {
            int fileLength = 0;
            string fileName = null;
            string fileType = null;
            string tempFilePath = null;
            Stream stream = null;
            HttpPostedFile postedFile = null;

            if (Context.Request.Files.Count > 0)
            {
                postedFile = Context.Request.Files[0];
            }

            if (postedFile != null && !Util.IsNullOrEmpty(postedFile.FileName))
            {
                fileLength = postedFile.ContentLength;
                fileName = postedFile.FileName;
                fileType = postedFile.ContentType;
                stream = postedFile.InputStream;
            }
            else
            {
                StreamManager sm = (StreamManager)Context.Items[typeof(StreamManager)];
                if (sm != null && sm.HasFile)
                {
                    fileLength = sm.FileLength;
                    fileName = sm.FileName;
                    fileType = sm.FileType;
                    tempFilePath = sm.TempFilePath;
                }
                else
                {
                    if (sm != null)
                        UploadModule.WriteUploadError(Context, "Unable to find the uploaded file from StreamManager(sm!=null).", null);
                    else
                        UploadModule.WriteUploadError(Context, "Unable to find the uploaded file from StreamManager(sm==null).", null);
                    Context.Response.End();
                    return;
                }
            }

            // Validation runs before saving, so a rejected file is never stored under a Guid.
            fileName = Util.GetFileName(fileName);
            ValidateFileInfo(fileLength, fileName, fileType);

            // A fresh Guid names the stored file; CurrentFileGuid and the later WriteValidationOK
            // use it through _fileguid.
            _fileguid = Guid.NewGuid();
            if (tempFilePath != null)
                GetUploaderProvider().Save(_fileguid, fileName, tempFilePath);
            else
                GetUploaderProvider().Save(_fileguid, fileName, stream);
        }

        /// <summary>
        /// The Guid comes from the query string; the constructor throws on a missing or malformed
        /// value, and PreProcessRequest reports that as an upload error.
        /// </summary>
        private void ProcessAddonUpload()
        {
            _fileguid = new Guid(QueryString["_AddonGuid"]);
            UploadModule.HandleAddonUpload(Context);
        }

        /// <summary>
        /// If the provider already holds the Guid, the stored name and size are validated.
        /// Otherwise, an _AddonEmpty value of 1 means a zero-byte file, which is validated and
        /// saved as an empty stream. Without it, a cached error for that Guid, or a not-found
        /// error, is written and the response ends.
        /// </summary>
        private void ProcessAddonVerify()
        {
            _fileguid = new Guid(QueryString["_AddonGuid"]);
            Guid guid = _fileguid;
            int fileSize;
            string fileName;
            bool validated;

            if (!GetUploaderProvider().GetInfo(guid, out fileName, out fileSize, out validated))
            {
                if (Util.GetUploadParam(Context, "_AddonEmpty") == "1")
                {
                    fileName = Util.GetUploadParam(Context, "_AddonFileName");
                    fileName = Util.GetFileName(fileName);
                    // Size is passed as 0 and type as null, so only the extension and name checks
                    // can fail here.
                    ValidateFileInfo(0, fileName, null);
                    GetUploaderProvider().Save(guid, fileName, new MemoryStream());
                }
                else
                {
                    string error = (string)Context.Cache["UploaderError:" + guid.ToString()];
                    if (!Util.IsNullOrEmpty(error))
                    {
                        UploadModule.WriteUploadError(Context, error, null);
                    }
                    else
                    {
                        UploadModule.WriteUploadFileNotFoundError(Context, GetUploaderProvider());
                    }
                    Context.Response.End();
                }
            }
            else
            {
                fileName = Util.GetFileName(fileName);
                ValidateFileInfo(fileSize, fileName, null);
            }
        }

        /// <summary>
        /// With MaxSizeKB 100 the limit is 102400 bytes, so 102401 throws Error:TOOLARGE:102401.
        /// Extension and mime failures both throw Error:INVALIDEXT. On the add-on paths the type is
        /// null.
        /// </summary>
        private void ValidateFileInfo(int filesize, string filename, string filetype)
        {
            if (MaxSizeKB > 0)
            {
                if (filesize > MaxSizeKB * 1024)
                    throw new Exception("Error:TOOLARGE:" + filesize);
            }

            // Built fresh from the current properties on each call, so changes made before
            // PreProcessRequest take effect.
            UploaderValidateOption option = CreateValidateOption();
            if (!option.MatchExtension(filename))
                throw new Exception("Error:INVALIDEXT");
            if (!option.MatchMimeType(filename, filetype))
                throw new Exception("Error:INVALIDEXT");

            Util.ValidateShortName(filename);
        }

        internal UploaderValidateOption CreateValidateOption()
        {
            UploaderValidateOption option = new UploaderValidateOption();
            option.AllowedFileExtensions = AllowedFileExtensions;
            option.AllowedFileMimeTypes = AllowedFileMimeTypes;
            option.EnableMimetypeChecking = EnableMimetypeChecking;
            return option;
        }

        /// <summary>
        /// Members that depend on PreProcessRequest results call this first and throw if it has not
        /// run.
        /// </summary>
        private void CheckProcessed()
        {
            if (!_preprocessed)
                throw new Exception("Call PreProcessRequest before access this member!");
        }

        public bool IsValidationRequest
        {
            get
            {
                CheckProcessed();
                return _isverify;
            }
        }

        /// <summary>
        /// Stays Guid.Empty when PreProcessRequest did not recognize an upload.
        /// </summary>
        public Guid CurrentFileGuid
        {
            get
            {
                CheckProcessed();
                return _fileguid;
            }
        }

        public void WriteValidationOK()
        {
            WriteValidationOK(null);
        }

        /// <summary>
        /// Persists the file before reporting success; if persisting fails, the client gets an
        /// error carrying the same server data instead.
        /// </summary>
        public void WriteValidationOK(string serverdata)
        {
            CheckProcessed();
            try
            {
                GetUploaderProvider().Persist(_fileguid);
            }
            catch (Exception ex)
            {
                UploadModule.WriteUploadError(Context, ex.Message, serverdata);
                return;
            }
            UploadModule.WriteUploadOK(Context, _fileguid, serverdata);
        }

        public void WriteValidationError(string errormsg)
        {
            CheckProcessed();
            UploadModule.WriteUploadError(Context, errormsg, null);
        }

        public void WriteValidationError(string errormsg, string serverdata)
        {
            CheckProcessed();
            UploadModule.WriteUploadError(Context, errormsg, serverdata);
        }

        /// <summary>
        /// Skips the validated check because the file is still being validated; returns null if the
        /// provider has no entry for the Guid.
        /// </summary>
        public MvcUploadFile GetValidatingFile()
        {
            CheckProcessed();
            if (!IsValidationRequest)
                throw new Exception("Current request is not validation request");
            return InternalGetFile(CurrentFileGuid, false);
        }

        /// <summary>
        /// Returns null for an unknown Guid and throws if the file was never marked validated.
        /// </summary>
        public MvcUploadFile GetUploadedFile(Guid guid)
        {
            return InternalGetFile(guid, true);
        }

        internal MvcUploadFile InternalGetFile(Guid guid, bool checkValidated)
        {
            string fileName;
            int fileSize;
            bool validated;
            bool found = GetUploaderProvider().GetInfo(guid, out fileName, out fileSize, out validated);
            if (!found)
                return null;

            if (checkValidated)
            {
                Util.ValidateLicense(Context);
                if (!validated)
                    throw new Exception("This file is not validated!");
            }

            // Ties the file to this uploader, so its operations go through this uploader's
            // provider and stop working once it is disposed.
            MvcUploadFile file = new MvcUploadFile();
            file._uploader = this;
            file._filename = fileName;
            file._filesize = fileSize;
            file._guid = guid;
            return file;
        }
	}
}
