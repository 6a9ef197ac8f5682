/*
 * Intercepts ASP.NET requests to serve uploader resources and to receive file uploads posted from
 * an iframe form or in chunks, while publishing per-upload progress that a separate polling
 * request can read. Each request starts in BeginInvokeCompleted. It resets the per-request fields,
 * may swap in a worker-request wrapper that counts bytes into uploadstatus, and then hands off to
 * HandleBeginRequest either at once or, when session access is enabled, at AcquireRequestState.
 * Progress sits in the static statustable while a body is being read and moves to the runtime
 * cache afterwards, so Handle_QueryStatus checks both in that order. Chunk errors are cached under
 * an UploaderError key, and providers and stream managers are disposed at EndRequest.
 */
using System;
using System.Collections;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Web.SessionState;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
using System.Drawing.Imaging;
using System.Net;
using System.Text;
using System.Security.Cryptography;
using System.Collections.Specialized;
using System.Web.Caching;

using System.Diagnostics;
using System.Security.Permissions;
using System.Web.Security;

namespace RTE
{
	/// <summary> 
	/// Summary description for UploadModule.
	/// </summary>
	/// 
	public class UploadModule : IHttpModule
	{
		/// <summary>
		/// Progress record for the current request. BeginInvokeCompleted replaces it at the start
		/// of every request, and the wrapper built by WWR.New receives the same instance, so byte
		/// counts from the body read show up here.
		/// </summary>
		private UploadStatus uploadstatus = null;
		/// <summary>
		/// Original worker request taken from the context; HandleIFrame_CreateStatus reads the
		/// preloaded body length from it.
		/// </summary>
		private HttpWorkerRequest wr = null;
		/// <summary>
		/// Wrapper around wr. It stays null when the request did not qualify in NeedWorkRequest or
		/// when building the wrapper threw; callers treat null as "no interception".
		/// </summary>
		private HttpWorkerRequest wwr = null;
		/// <summary>
		/// Exception caught while building the wrapper, kept instead of failing the request.
		/// </summary>
		private Exception wwrerr = null;
		/// <summary>
		/// Providers registered through AddProviderToDispose during this request;
		/// Application_EndRequest disposes them.
		/// </summary>
		private ArrayList _providers;
		
		/// <summary>
		/// These settings are read once when the type initializes. Apart from AllowSession, which
		/// Init lowercases, they are compared case-sensitively, for example against "True".
		/// </summary>
		private static string AppSettingsRewritePath = Util.AppSettings["RTE.AjaxUploader.RewritePath"];
		private static string AppSettingsBeginRequest = Util.AppSettings["RTE.AjaxUploader.BeginRequest"];
		private static string AppSettingsAllowSession = Util.AppSettings["RTE.AjaxUploader.AllowSession"];
		private static string AppSettingsUseAspNetStream = Util.AppSettings["RTE.AjaxUploader.UseAspNetStream"];
		private static string AppSettingsHideDirectory = Util.AppSettings["RTE.AjaxUploader.HideDirectory"];
		private static string AppSettingsShowStackTrace = Util.AppSettings["RTE.AjaxUploader.ShowStackTrace"];
		/// <summary>
		/// -1 means the SkipKB setting has not been read yet; UploadModuleSkipKB caches the parsed
		/// value here.
		/// </summary>
		private static int skipkb = -1;


		#region IHttpModule impl

		void IHttpModule.Init(HttpApplication context)
		{
			// AllowSession is normalized to lowercase, or "false" when absent, so later checks
			// only need to compare with "true".
			if(AppSettingsAllowSession == null)	
				AppSettingsAllowSession = "false";
			else
				AppSettingsAllowSession = AppSettingsAllowSession.ToLower();

				
			// The async begin handler and the plain BeginRequest handler run the same setup. The
			// BeginRequest app setting ("Delay" or not) decides which of the two actually does it.
			context.AddOnBeginRequestAsync(
				new BeginEventHandler(this.Application_BeginInvokeCompleted),
				new EndEventHandler(this.Application_EndInvokeCompleted));

			context.BeginRequest += new EventHandler(this.context_BeginRequest);
			
			context.AcquireRequestState += new EventHandler(this.Application_AcquireRequestState);
			context.EndRequest += new EventHandler(this.Application_EndRequest);
			context.Error += new EventHandler(this.Application_Error);
		}
		void IHttpModule.Dispose()
		{
		}
		#endregion
		
		public static bool LimitSpeedForTest
		{
			get
			{
				return true;
			}
		}

		/// <summary>
		/// Returns _UploadID only when it holds none of the characters that could end the quoted
		/// JavaScript string or the script block it is placed in. If the value is missing or
		/// rejected, an alert script is written into the response and a fixed placeholder id is
		/// returned, so callers always get a non-null id.
		/// </summary>
		internal static string GetAndCheckUploadID(HttpContext context)
		{
			string s = Util.GetUploadParam(context,"_UploadID");
			if(s!=null)
			{
				bool valid = true;
				foreach(char c in s)
				{
					switch(c)
					{
						case '<':
						case '>':
						case '\'':
						case '"':
						case '\\':
						case '\r':
						case '\n':
							valid = false;
							break;
					}
					// Stops scanning at the first rejected character.
					if(!valid)break;
				}
				if(valid)return s;
			}
			
			context.Response.Write("<script type='text/javascript'>");
			context.Response.Write("alert('Wrong _UploadID')");
			context.Response.Write("</script>");
			return "wronguploaderid";
		}

		
		/// <summary>
		/// Picks the message by provider type: custom providers get a generic text, and the
		/// built-in provider's temp directory is shown only when HideDirectory is not "True".
		/// </summary>
		internal static void WriteUploadFileNotFoundError(HttpContext context,UploaderProvider provider) 
		{
			BuildinProvider bp = provider as BuildinProvider;
			if(bp==null)
			{
				WriteUploadError(context,"Unable to find the uploaded file from custom provider.",null);
			}
			else if(AppSettingsHideDirectory == "True")
			{
				WriteUploadError(context,"Unable to find the uploaded file in temp directory.",null);
			}
			else
			{
				WriteUploadError(context,"Unable to find the uploaded file in directory : "+bp.GetTempDirectory(),null);
			}
		}


		internal static void WriteUploadError(HttpContext context,Exception error,string serverdata)
		{
			string msg;
			string ip = "127.0.0.1";
			try{ip = context.Request.UserHostAddress;}catch{}
			if((ip=="127.0.0.1"||ip=="::1") && !error.Message.StartsWith("ERROR"))
				msg = error.ToString();
			else
				msg = error.Message;
			if(AppSettingsShowStackTrace == "True")
			{
				msg = error.Message + "\r\nStackTrace:\r\n" + error.StackTrace;
			}   
			WriteUploadError(context,msg,serverdata);
		}


		/// <summary>
		/// The upload form posts into an iframe, so the reply is an HTML script that calls the
		/// parent page's CurrentUpload callback, if one exists. The id, error and server data are
		/// JS-encoded because they sit inside single-quoted literals.
		/// </summary>
		internal static void WriteUploadError(HttpContext context,string error,string serverdata) 
		{
			string id = GetAndCheckUploadID(context);
			context.Response.ContentType = "text/html";
			context.Response.Write("<script type='text/javascript'>");
			context.Response.Write("if(window.parent.CurrentUpload)window.parent.CurrentUpload.UploadError('"+Util.JSEncode(id)+"','"+Util.JSEncode(error)+"','"+Util.JSEncode(serverdata)+"')");
			context.Response.Write("</script>");
		}

		/// <summary>
		/// The guid is written unencoded; its standard string form holds only hex digits and
		/// hyphens.
		/// </summary>
		internal static void WriteUploadOK(HttpContext context, Guid guid, string serverdata)
		{
			string id = GetAndCheckUploadID(context);
			context.Response.ContentType = "text/html";
			context.Response.Write("<script type='text/javascript'>");
			context.Response.Write("if(window.parent.CurrentUpload)window.parent.CurrentUpload.UploadOK('"+Util.JSEncode(id)+"','"+guid+"','"+Util.JSEncode(serverdata)+"')");
			context.Response.Write("</script>");
		}

		internal static void WriteUploadNoFile(HttpContext context)
		{
			string id = GetAndCheckUploadID(context);
			context.Response.ContentType = "text/html";
			context.Response.Write("<script type='text/javascript'>");
			context.Response.Write("if(window.parent.CurrentUpload)window.parent.CurrentUpload.UploadNoFile('" +Util.JSEncode(id)+"')");
			context.Response.Write("</script>");

		}

		/// <summary>
		/// BeginInvokeCompleted stores the module instance in Items under its own type, so a
		/// non-null entry shows that the module handled this request.
		/// </summary>
		internal static bool IsUploadModuleInstalled(HttpContext Context)
		{
			return Context.Items[typeof(UploadModule)]!=null;
		}

		/// <summary>
		/// Parses RTE.AjaxUploader.SkipKB once and caches it; bodies smaller than this many KB get
		/// no progress record. Examples: missing setting gives 100, "abc" fails to parse and keeps
		/// 100, "-5" is reset to 100, "50" gives 50.
		/// </summary>
		public static int UploadModuleSkipKB
		{
			get 
			{
				if(skipkb!=-1)return skipkb;
				string s = Util.AppSettings["RTE.AjaxUploader.SkipKB"];
				int i = 100;
				if(!Util.IsNullOrEmpty(s))
				{
					try
					{
						i = int.Parse(s);
					}
					catch{}
					if(i<0)
					{
						i = 100;
					}
				}
				skipkb = i;
				return skipkb;
			}
		}

		/// <summary>
		/// Main dispatcher. It acts only on POSTs that carry UseUploadModule and _Namespace=RTE.
		/// "_Addon" values select the chunk or raw-upload handlers. Without an addon the request is
		/// either a progress poll or a classic iframe form post.
		/// </summary>
		internal void HandleBeginRequest(HttpContext context)
		{
			if(context.Request.HttpMethod != "POST")return;
			string useupm = Util.GetUploadParam(context,"UseUploadModule");
			if(useupm==null)
				return;
			if(Util.GetUploadParam(context,"_Namespace") != "RTE")return;
			
			// An empty body together with an NTLM Authorization header is answered with an error
			// instead of being processed as an upload.
			if(context.Request.ContentLength == 0)
			{
				string auth = context.Request.Headers["Authorization"];
				if(auth!=null && auth.StartsWith("NTLM "))
				{
					context.Response.Write("Error:"+Util.JSEncode("Unable upload data via Flash+NTLM"));
					DoCompleteRequest(context);
					return;
				}
			}

			// Buffering is turned on so that error paths such as HandleError can still clear the
			// response and replace it.
			context.Response.Buffer = true;
			context.Response.Cache.SetAllowResponseInBrowserHistory(false);

			string addon = Util.GetUploadParam(context,"_Addon");
			if(!Util.IsNullOrEmpty(addon))
			{
				if(addon=="upload") 
				{
					Guid guid = new Guid(Util.GetUploadParam(context,"_AddonGuid"));
					
					// A prior failure for this guid is looked up under "UploaderError:"+guid,
					// where the upload handlers store it. With GetUploaderError=1 the client
					// fetches that text, or gets 404 if none is cached.
					string uploaderr = (string)context.Cache["UploaderError:"+guid.ToString()];
					if(Util.GetUploadParam(context,"GetUploaderError")=="1")
					{
						if(uploaderr==null)
						{
							context.Response.StatusCode = 404;
							context.Response.Write("Error Not Found");
							DoCompleteRequest(context);
						}
						else
						{
							context.Response.ContentType = "text/plain";
							context.Response.Write(uploaderr);
							DoCompleteRequest(context);
						}
					}
					else
					{
						HandleAddonUpload_ParseMode(context);
					}
				}
				// These are separate ifs rather than else-ifs, but addon can match only one value,
				// so at most one branch runs.
				if(addon=="xhttp")
				{
					HandleAddonUpload(context);
					DoCompleteRequest(context);
				}
				if(addon=="verify")
				{
					DoRewritePath(context);
				}
			}
			else
			{
				string checkstatus = Util.GetUploadParam(context,"CheckUploadStatus");
				if(checkstatus=="True")
				{
					Handle_QueryStatus(context);
				}
				else
				{	
					// Marks the request so that HandleError answers an unhandled exception with
					// the iframe error script.
					context.Items["IsIFrameUploadRequest"] = true;
					// Only "Dynamic" mode creates a progress record; other UseUploadModule values
					// go straight to the path rewrite.
					if(useupm == "Dynamic")
					{
						HandleIFrame_CreateStatus(context);
					}
					DoRewritePath(context);
				}
			}
		}
		
		/// <summary>
		/// Strips the uploader's own query parameters and any cookieless-session segment from the
		/// URL, so the page sees its plain path. The original query string is saved in Items first.
		/// Example: "/app/(S(abc))/page.aspx?x=1&amp;UseUploadModule=Dynamic" becomes path
		/// "/app/page.aspx" with query "x=1".
		/// </summary>
		private static void DoRewritePath(HttpContext context) 
		{
			if(AppSettingsRewritePath != null)
			{
				// "False" and "IIS7" (any case) turn rewriting off completely.
				if(String.Compare(AppSettingsRewritePath,"False",true)==0)return;
				if(String.Compare(AppSettingsRewritePath,"IIS7",true)==0)
				{
					return;
				}
			}
			context.Items["RTE.AjaxUploader.QueryString"] = new NameValueCollection(context.Request.QueryString);
			string url;
			// A missing setting makes String.Compare return non-zero, so the RawUrl branch is used
			// by default.
			if(String.Compare(AppSettingsRewritePath,"RawUrl",true)==0)url = context.Request.RawUrl;
			else if(String.Compare(AppSettingsRewritePath,"PathAndQuery",true)==0)url = context.Request.Url.PathAndQuery;
			else url = context.Request.RawUrl;

			int index = url.IndexOf("?");
			if(index == -1)return;
			string path = url.Substring(0,index);
			string queryString = url.Substring(index+1);

			
			// Everything from UseUploadModule= onward is dropped, which assumes the uploader's
			// parameters come last. The separator left at the end is trimmed.
			index = queryString.IndexOf("UseUploadModule=");
			if(index == -1)return ;
			queryString  = queryString.Substring(0,index).TrimEnd('?','&');
		
			
			// Removes "/(S(...))" from the path: start points at its leading slash and close+2 at
			// the slash that follows "))".
			if(path.IndexOf('(')!=-1 && path.IndexOf(')')!=-1)	
			{
				int close = path.IndexOf("))/");
				int start = path.IndexOf("/(S(");
 				
				if(close!=-1 && start!=-1)
				{
					path = path.Substring(0,start)+path.Substring(close+2);
				}
			}
			
			// Paths ending in "/" are left as they are.
			if(path.Split('?')[0].EndsWith("/"))return;
			
			context.RewritePath(path,null,queryString);
		}
		/// <summary>
		/// Serves the blank iframe page, the client script and embedded files for GET requests with
		/// a "type" parameter. It returns false only when the request is not a resource request;
		/// true means the response has been written.
		/// </summary>
		public static bool HandleResource(HttpContext context)
		{
			if(context.Request.HttpMethod != "GET")return false;

			string resType = Util.GetUploadParam(context,"type");
			if(Util.IsNullOrEmpty(resType))return false;

			context.Response.ClearHeaders();

			string ifModifiedSince = context.Request.Headers["If-Modified-Since"];

			if(!Util.IsNullOrEmpty(ifModifiedSince))
			{
				// Any parameters after ";" in If-Modified-Since are cut off before the date is
				// parsed.
				int ifModifiedSinceLength = ifModifiedSince.IndexOf(";");
				if(ifModifiedSinceLength != -1)
				{
					ifModifiedSince = ifModifiedSince.Substring(0,ifModifiedSinceLength).Trim();
				}
			}

			if(!Util.IsNullOrEmpty(ifModifiedSince))
			{
				bool isTimeNumeric = false;				
				DateTime t = DateTime.MinValue;
				try
				{
					t = DateTime.Parse(ifModifiedSince);
					isTimeNumeric = true;
				}
				catch
				{
				}
				if(isTimeNumeric)
				{
					// Answers 304 when the client's date is within one second of the assembly file
					// time, which is also sent as Last-Modified. A date that fails to parse is
					// ignored, and the full resource is sent.
					TimeSpan diff = Util.AssemblyFileTime-t;
					if(diff.TotalSeconds<1 && diff.TotalSeconds>-1)
					{
						context.Response.Status = "304 (Not Modified)";
						return true;
					}
				}
			}

			if(resType=="emptyhtml")
			{
				context.Response.ContentType="text/html";
				context.Response.Cache.SetETag(Guid.NewGuid().ToString());
				context.Response.Cache.SetCacheability(HttpCacheability.Public);
				context.Response.Cache.SetLastModified(Util.AssemblyFileTime);
				context.Response.AddHeader("Expires",DateTime.Now.AddMonths(5).ToString("R"));
				context.Response.Write("<html><head><title>EMPTY</title></head><body></body></html>");
			}
			else if(resType=="script")
			{
				context.Response.ContentType="text/javascript";
				context.Response.Cache.SetETag(Guid.NewGuid().ToString());
				context.Response.Cache.SetCacheability(HttpCacheability.Public);
				context.Response.Cache.SetLastModified(Util.AssemblyFileTime);
				// Far-future expiry is set only when the request carries a _ver parameter, so
				// unversioned script URLs are not cached as long.
				if(!Util.IsNullOrEmpty(context.Request.QueryString["_ver"]))
				{
					context.Response.AddHeader("Expires",DateTime.Now.AddMonths(5).ToString("R"));
				}
				context.Response.Write(Util.GetScriptCode());
			}
			else if(resType=="file")
			{
				string file = Util.GetUploadParam(context,"file");
				if(file==null)
				{
					context.Response.Status = "404 (Not Found)";
					return true;
				}
				// The name is lowercased before the content-type check and the resource lookup.
				// Example: file=Logo.GIF looks up "RTE.Resources.logo.gif" and is served as
				// image/gif.
				file = file.ToLower();
				if(file.ToLower().EndsWith(".gif"))context.Response.ContentType="image/gif";
				else if(file.ToLower().EndsWith(".png"))context.Response.ContentType="image/png";
				else if(file.ToLower().EndsWith(".swf"))context.Response.ContentType="application/x-shockwave-flash";
				else context.Response.ContentType="application/octet-stream";
				
				Stream s = typeof(UploaderBase).Assembly.GetManifestResourceStream("RTE.Resources."+file);
				try
				{
					if(s==null)
					{
						context.Response.Status = "404 (Not Found)";
						return true;
					}
					// The whole resource is read into memory so that an exact Content-Length can
					// be sent.
					byte[] data = new byte[s.Length];
					s.Read(data,0,data.Length);

					context.Response.AddHeader("Content-Length",data.Length.ToString());
					context.Response.AddHeader("UploaderResource","4");
					if(!Util.IsNullOrEmpty(context.Request.QueryString["_ver"]))
					{
						context.Response.Cache.SetExpires(DateTime.Now.AddMonths(5));
					}
					context.Response.Cache.SetETag(Guid.NewGuid().ToString());
					context.Response.Cache.SetLastModified(Util.AssemblyFileTime);		
					context.Response.Cache.SetCacheability(HttpCacheability.Public);
					context.Response.BinaryWrite(data);
				}
				finally
				{
					if(s!=null)((IDisposable)s).Dispose();
				}
			}

			return true;
		}

		/// <summary>
		/// Builds the progress key from the file path, client address, client host name and
		/// _UploadID. The upload post and its polling requests must share all four to find the same
		/// record, e.g. "UploadModule:/Upload.aspx:&lt;addr&gt;:&lt;host&gt;:u1".
		/// </summary>
		private static string GetStatusKey(HttpContext context)
		{
			string filepath = context.Request.FilePath;
			string userHostAddress = context.Request.UserHostAddress;
			string userHostName = context.Request.UserHostName;
			string uploadid = Util.GetUploadParam(context,"_UploadID");

			return "UploadModule:"+filepath+":"+userHostAddress+":"+userHostName+":"+uploadid;
		}


		internal void HandleIFrame_CreateStatus(HttpContext context)
		{
			// The size limit is checked against the declared Content-Length before any body is
			// read. Example: _MaxSizeKB=1024 and a length of 2000000 exceed 1048576, so
			// "Error:TOOLARGE:2000000" is cached for polling, written to the iframe, and the
			// request ends.
			int len = context.Request.ContentLength;
			string key = GetStatusKey(context);
			string ms = Util.GetUploadParam(context,"_MaxSizeKB");
			if(!Util.IsNullOrEmpty(ms))
			{
				if( len  > int.Parse(ms) * 1024)
				{
					string error = "Error:TOOLARGE:" + len;
					uploadstatus.Error = error;
					HttpRuntime.Cache.Insert(key,uploadstatus,null,DateTime.MaxValue,TimeSpan.FromSeconds(30),CacheItemPriority.NotRemovable,null);
					WriteUploadError(context,error,null);
					DoCompleteRequest(context);
					return;
				}
			}


			// Bodies under the SkipKB threshold get no progress record, so a poll for them returns
			// null.
			if(len< UploadModuleSkipKB*1024)
			{
			}
			else if(wwr == null)
			{
					// Without a wrapper no live progress exists, so the record is only cached for
					// pollers.
					HttpRuntime.Cache.Insert(key,uploadstatus,null,DateTime.MaxValue,TimeSpan.FromSeconds(30),CacheItemPriority.NotRemovable,null);

			}
			else
			{
				// During interception the record sits in the static table, where polling requests
				// see the live byte counts that the wrapper updates while the body is read.
				uploadstatus.Intercept = true;
				statustable[key]=uploadstatus;
				
				try
				{
					try
					{
						// Counts the part of the body that the server has already preloaded before
						// the wrapper reads the rest.
						uploadstatus.UploadedLength = wr.GetPreloadedEntityBodyLength();
						
						WWR.ChangeToStreamModeIfNeeded(wwr,context);

						if(!WWR.IsStreamMode(wwr))
						{
							// Seeking to the end and back makes ASP.NET pull the whole body
							// through the wrapper now, which drives the progress counts.
							Stream dummy = context.Request.InputStream;
							dummy.Seek(0,SeekOrigin.End);
							dummy.Seek(0,SeekOrigin.Begin);

							dummy.ToString();
						}
						uploadstatus.Finish = true;
					}
					catch(Exception ex)
					{
				
						uploadstatus.Error = ex.Message;

						if(AppSettingsShowStackTrace == "True")
						{
							uploadstatus.Error = ex.ToString();
						}   

						WriteUploadError(context,ex,null);
						DoCompleteRequest(context);
						return;
					}	
				}
				finally
				{
					// Whether the read succeeded or failed, the record moves from the static table
					// to the cache with a 30-second sliding expiry. The final state therefore
					// stays readable for a short time after the post finishes.
					HttpRuntime.Cache.Insert(key,uploadstatus,null,DateTime.MaxValue,TimeSpan.FromSeconds(30),CacheItemPriority.NotRemovable,null);
					statustable.Remove(key);
				
					if(!WWR.IsStreamMode(wwr))
					{
						SetWorkerRequest(context.Request,wr);	
					}
				}
			}
			
		}

	
		/// <summary>
		/// Progress poll. It checks the live table first, then the cache, and writes a JSON-like
		/// object prefixed with "JSON:"; the trailing "$:0" lets every real field end with a comma.
		/// Example:
		/// "JSON:{ContentLength:500000,UploadedLength:120000,Finish:false,Disconnect:false,Intercept:true,Error:null,$:0}".
		/// </summary>
		internal static void Handle_QueryStatus(HttpContext context)
		{
			string key = GetStatusKey(context);
			UploadStatus status = (UploadStatus)statustable[key];
			if(status==null)
			{
				status = (UploadStatus)HttpRuntime.Cache[key];
			}
			if(status==null)
			{
				context.Response.Write("JSON:null");
			}
			else
			{
				context.Response.Write("JSON:{");
				context.Response.Write("ContentLength:");
				context.Response.Write(status.ContentLength);
				context.Response.Write(",");

				context.Response.Write("UploadedLength:");
				context.Response.Write(status.UploadedLength);
				context.Response.Write(",");

				context.Response.Write("Finish:");
				context.Response.Write(status.Finish?"true":"false");
				context.Response.Write(",");
				
				context.Response.Write("Disconnect:");
				context.Response.Write(status.Disconnect?"true":"false");
				context.Response.Write(",");

				context.Response.Write("Intercept:");
				context.Response.Write(status.Intercept?"true":"false");
				context.Response.Write(",");

				context.Response.Write("Error:");
				context.Response.Write(status.Error==null?"null":"'"+Util.JSEncode(status.Error)+"'");
				context.Response.Write(",");
				
				context.Response.Write("$:0}");
			}
			DoCompleteRequest(context);
		}

		/// <summary>
		/// Entry point for chunked and raw uploads keyed by _AddonGuid. It returns false when there
		/// is no addon or the addon is unknown. On the upload path it does not complete the
		/// request, so callers do that.
		/// </summary>
		public static bool HandleAddonUpload(HttpContext context)
		{
			string addon = Util.GetUploadParam(context,"_Addon");

			if(Util.IsNullOrEmpty(addon))return false;
			Guid guid = new Guid(Util.GetUploadParam(context,"_AddonGuid"));
			if(Util.GetUploadParam(context,"GetUploaderError")=="1")
			{
				string uploaderr = (string)context.Cache["UploaderError:"+guid.ToString()];
				if(uploaderr==null)
				{
					context.Response.StatusCode = 404;
					context.Response.Write("Error Not Found");
					DoCompleteRequest(context);
				}
				else
				{
					context.Response.ContentType = "text/plain";
					context.Response.Write(uploaderr);
					DoCompleteRequest(context);
				}
				return true;
			}

			if(addon=="upload")return HandleAddonUpload_Upload(context,guid);
			if(addon=="xhttp")return HandleAddonUpload_Xhttp(context,guid);
			
			return false;
		}

		/// <summary>
		/// Handles a chunk sent as a base64 text body. _PartialStart is the byte offset of the
		/// chunk. An existing file is trimmed to that offset before the chunk is appended, so a
		/// resent chunk replaces its earlier copy. Example: 3000 bytes stored and start=2000 trims
		/// to 2000, then appends.
		/// </summary>
		private static bool HandleAddonUpload_Xhttp(HttpContext context, Guid guid)
		{
			try
			{	
				Stream stream = context.Request.InputStream;
				
				stream.Seek(0,SeekOrigin.Begin);
				string data;
				using(StreamReader sr = new StreamReader(stream,Encoding.ASCII))
				{
					data = sr.ReadToEnd();
				}

				

				byte[] bdata = Convert.FromBase64String(data);
				int start = int.Parse(context.Request.QueryString["_PartialStart"]);
				string name = context.Request.QueryString["_PartialFileName"];
				using(UploaderProvider provider = UploaderProvider.CreateAndInit(context,null,true))
				{
					string name1;
					int size;
					bool persisted;
					if(provider.GetInfo(guid,out name1,out size,out persisted))
					{
						// A start of 0 must create the file and a later offset must extend one; a
						// mismatch is rejected.
						if(start==0)throw new Exception("Guid already exists!");
						if(persisted)throw new Exception("File is persisted?");
						provider.TrimToLength(guid,start);
						provider.AppendData(guid,Util.GetFileName(name),new MemoryStream(bdata));
					}
					else
					{
						if(start!=0)throw new Exception("File not exists!");
						provider.Save(guid,Util.GetFileName(name),new MemoryStream(bdata));
					}
				}
			}
			catch(Exception ex)
			{
				context.Response.ContentType = "text/plain";
				
				if(AppSettingsShowStackTrace == "True")
				{
					context.Response.Write("Error:" + ex.ToString());
				}
				else
				{
					context.Response.Write("Error:" + ex.Message);
				}

				DoCompleteRequest(context);
				return true;
			}

			context.Response.ContentType = "text/plain";
			context.Response.Write("OK");
			DoCompleteRequest(context);
			return true;
		}

		/// <summary>
		/// Handles a multipart chunk or a whole file. _GetAddonInfo=size reports how many bytes are
		/// stored for the guid, or 0 if none, so a client can tell where to resume.
		/// </summary>
		private static bool HandleAddonUpload_Upload(HttpContext context, Guid guid)
		{
			if(Util.GetUploadParam(context,"_GetAddonInfo")=="size")
			{
				UploaderProvider provider = UploaderProvider.CreateAndInit(context,null,true);
				try
				{
					string name;
					int size;
					bool persisted;
					if(!provider.GetInfo(guid,out name,out size,out persisted))
					{
						size = 0;
					}
					context.Response.Write(size.ToString());
				}
				finally
				{
					if(provider!=null)((IDisposable)provider).Dispose();
				}
				return true;
			}

			try
			{
				if(context.Request.Files.Count==0)
				{
					throw new Exception("No Request Files! Content-Length:"+context.Request.ContentLength);
				}
				// When the partial header is present, an optional size header must match the
				// received file length exactly.
				string partial = context.Request.Headers["GartaTra.AjaxUploader.Partial"];
				HttpPostedFile file = context.Request.Files[0];
				if(!Util.IsNullOrEmpty(partial))
				{
					string xsize = context.Request.Headers["GartaTra.AjaxUploader.PartialSize"];
					if(!Util.IsNullOrEmpty(xsize))
					{
						int expected = int.Parse(xsize);
						if(file.ContentLength != expected)
							throw new Exception("Invalid partial size");
					}
				}
				
				Stream stream = file.InputStream;
				
				try
				{
					UploaderProvider provider = UploaderProvider.CreateAndInit(context,null,true);
					try
					{
						string name;
						int size;
						bool persisted;
						bool exists = provider.GetInfo(guid,out name,out size,out persisted);
						// No partial header or "Start" requires a new guid and saves; "Part" and
						// "Last" require an existing, unpersisted file and append; any other value
						// is an error.
						if(Util.IsNullOrEmpty(partial))
						{
							if(exists)
								throw new Exception("X1 Guid Error!");
							provider.Save(guid,Util.GetFileName(file.FileName),stream);
						}
						else if(partial == "Start")
						{
							if(exists)
								throw new Exception("Guid already exists!");
							provider.Save(guid,Util.GetFileName(file.FileName),stream);
						}
						else if(partial == "Part" || partial == "Last")
						{
							if(!exists)
								throw new Exception("File not exists!");
							if(persisted)
								throw new Exception("File is persisted?");
							provider.AppendData(guid,Util.GetFileName(file.FileName),stream);
						}
						else
						{
							throw new Exception("Invalid _AddonPartial:"+partial);
						}
					}
					finally
					{
						if(provider!=null)((IDisposable)provider).Dispose();
					}
				}
				finally
				{
					if(stream!=null)((IDisposable)stream).Dispose();
				}

			}
			catch(Exception ex)
			{
				// The full exception text is cached under the guid so that a later
				// GetUploaderError=1 request can read it. Clients that send the client-flag header
				// get it raw, all others JS-encoded.
				context.Cache["UploaderError:"+guid.ToString()] = ex.ToString();
				try{context.Response.ContentType = "text/plain";}catch{}
				if(context.Request.Headers["GartaTra.AjaxUploader.Silverlight"]=="1")
				{
					context.Response.Write("Error:" + ex.ToString());
				}
				else
				{
					context.Response.Write("Error:" + Util.JSEncode(ex.ToString()));
				}
				return true;
			}
			context.Response.Write("OK");
			return true;
		}
		
		/// <summary>
		/// Receives a whole file posted with _Addon=upload. Bodies large enough for NeedWorkRequest
		/// are streamed by StreamManager from the wrapper into a temp file. Smaller bodies, or
		/// cases where that read did not succeed, fall back to the standard parsed Request.Files.
		/// </summary>
		private void HandleAddonUpload_ParseMode(HttpContext context)
		{
			if(!NeedWorkRequest(context))
			{
				HandleAddonUpload(context);
				DoCompleteRequest(context);
				return;
			}

			Guid guid = new Guid(Util.GetUploadParam(context,"_AddonGuid"));
				
			bool ok = false;
			try
			{
				using(UploaderProvider provider = UploaderProvider.CreateAndInit(context,null,true))
				{
					string name;
					int size;
					bool persisted;
					if(provider.GetInfo(guid,out name,out size,out persisted))
					{
						throw new Exception("X2 Guid Error!");
					}
					
					// StreamManager can read only while ASP.NET has not yet consumed the body
					// through the wrapper.
					if(wwr!=null && !WWR.IsReadEntityBodyCalled(wwr))
					{
						using(StreamManager sm = new StreamManager(context))
						{
							if(sm.LoadRequest(wwr))
							{
								provider.Save(guid,sm.FileName,sm.TempFilePath);
								ok = true;
							}
						}
					}
					if(!ok)
					{
						if(context.Request.Files.Count>0)
						{
							HttpPostedFile file = context.Request.Files[0];
							using(Stream stream = file.InputStream)
							{
								provider.Save(guid,Util.GetFileName(file.FileName),stream);
							}
						}
						else
						{
							throw new Exception("Error when read request data.");
						}
					}
				}
			}
			catch(Exception ex)
			{
				context.Cache["UploaderError:"+guid.ToString()] = ex.ToString();
				try{context.Response.ContentType = "text/plain";}catch{}
				if(context.Request.Headers["GartaTra.AjaxUploader.Silverlight"]=="1")
				{
					context.Response.Write("Error:" + ex.ToString());
				}
				else
				{
					context.Response.Write("Error:" + Util.JSEncode(ex.ToString()));
				}
				DoCompleteRequest(context);
				return;
			}
			context.Response.ContentType = "text/plain";
			context.Response.Write("OK");
			DoCompleteRequest(context);
		}

		/// <summary>
		/// Skips to EndRequest; if CompleteRequest throws, Response.End is used to stop the request
		/// instead.
		/// </summary>
		private static void DoCompleteRequest(HttpContext context)
		{
			try
			{
				context.ApplicationInstance.CompleteRequest();
			}
			catch(Exception)
			{
				context.Response.End();
			}
		}
		
		/// <summary>
		/// Walks down nested HttpExceptions to the first inner exception of another type, or to the
		/// last one without an inner exception. Example: an HttpException wrapping an IOException
		/// reports the IOException. Only iframe posts and requests with the client-flag header get
		/// a special reply.
		/// </summary>
		private static void HandleError(HttpContext context)
		{
			Exception error = context.Error;

			for(;error is HttpException;error = error.InnerException)
			{
				if(error.InnerException == null)
				{
					break;
				}
			}

			if(true.Equals(context.Items["IsIFrameUploadRequest"]))
			{
				try{context.Response.Clear();}catch{}
				WriteUploadError(context,error,null);
				try{context.Response.Flush();}catch{}
				context.ApplicationInstance.CompleteRequest();
				context.Response.End();
			}
			else if(context.Request.Headers["GartaTra.AjaxUploader.Silverlight"] == "1" )
			{	
				Guid guid = new Guid(Util.GetUploadParam(context,"_AddonGuid"));
				context.Cache["UploaderError:"+guid.ToString()] = error.ToString();

				// Status 200 lets the client read the error text in the body instead of a failed
				// response.
				try{context.Response.Clear();context.Response.StatusCode = 200;context.Response.ContentType = "text/plain";}
				catch(Exception ex)
				{
					ex.ToString();
				}
				context.Response.Write("Error:" + error.ToString());
				try{context.Response.Flush();}catch{}
				context.ApplicationInstance.CompleteRequest();
				context.Response.End();
			}
		}

		/// <summary>
		/// Reports the error first, then releases any StreamManager stored for this request.
		/// </summary>
		private void Application_Error(object sender, EventArgs e)
		{
			HandleError(((HttpApplication)sender).Context);

			HttpContext context = ((HttpApplication)sender).Context;
			StreamManager sm = (StreamManager)context.Items[typeof(StreamManager)];
			if(sm!=null)
			{
				sm.Dispose();
			}
		}
		
		/// <summary>
		/// Decides whether to swap in the worker-request wrapper. Only bodies of at least 204800
		/// bytes qualify, and only when the ASP.NET stream setting and tracing are off. Chunked
		/// uploads, size queries, and "verify" or "xhttp" requests are excluded.
		/// </summary>
		private bool NeedWorkRequest(HttpContext context)
		{
			if(context.Request.ContentLength < 204800)return false;

			if(AppSettingsUseAspNetStream == "True")return false;
			if(context.Trace.IsEnabled)return false;

			string partial = context.Request.Headers["GartaTra.AjaxUploader.Partial"];
			if(!Util.IsNullOrEmpty(partial))return false;

			if(Util.GetUploadParam(context,"_GetAddonInfo")=="size")return false;

			string addon = Util.GetUploadParam(context,"_Addon");
			if(addon=="verify" || addon=="xhttp") return false;
			
			return true;
		}

		/// <summary>
		/// Runs synchronously and returns an already completed result, invoking the callback at
		/// once, so the pipeline never waits.
		/// </summary>
		private IAsyncResult Application_BeginInvokeCompleted(Object sender, EventArgs args, AsyncCallback callback, Object state)
		{
			if(AppSettingsBeginRequest != "Delay")
			{
				HttpContext context = ((HttpApplication)sender).Context;
				BeginInvokeCompleted(context);
			}
			IAsyncResult r = new CompletedAsyncResult(state);
			if(callback!=null)callback.Invoke(r);
			return r;
		}

		private void Application_EndInvokeCompleted(IAsyncResult result)
		{
		}
		
		private void context_BeginRequest(object sender, EventArgs e)
		{
			if(AppSettingsBeginRequest == "Delay")
			{
				HttpContext context = ((HttpApplication)sender).Context;
				BeginInvokeCompleted(context);
			}
			
		}

		/// <summary>
		/// Per-request setup. It clears impersonation state and the instance fields, and registers
		/// this instance in Items for IsUploadModuleInstalled and AddProviderToDispose. It then
		/// serves resource URLs or prepares upload handling.
		/// </summary>
		private void BeginInvokeCompleted(HttpContext context)
		{
			ImpersonateHelper.ClearCurrentState();
			this.wr = null;
			this.wwr = null;
			this.wwrerr = null;

			this._providers = null;
			this.uploadstatus = new UploadStatus();

			context.Items[typeof(UploadModule)] = this;

			bool handleResourceIsTrue = false;
			string url = context.Request.FilePath.ToLower();
			// Both sides are lowercased, so the resource path matches in any case.
			if(url.EndsWith("RTE_Uploader_Resource.axd".ToLower()))
			{
				if(HandleResource(context))
				{
					DoCompleteRequest(context);
					handleResourceIsTrue = true;
				}
			}

			if(!handleResourceIsTrue)
			{
				string useupm = Util.GetUploadParam(context,"UseUploadModule");
				string checkstatus = Util.GetUploadParam(context,"CheckUploadStatus");

				if(useupm!=null && checkstatus!="True")
				{
					// Counters start from the declared length, and the wrapper shares uploadstatus
					// so its reads update the same record.
					if(NeedWorkRequest(context))
					{
						try
						{
							uploadstatus.ContentLength = context.Request.ContentLength;
							uploadstatus.UploadedLength = 0;

							#region Obtain Base HttpWorkerRequest
							IServiceProvider iip = (IServiceProvider)context;
							this.wr = (HttpWorkerRequest)iip.GetService(typeof(HttpWorkerRequest));
							#endregion

							#region Replace HttpWorkerRequest
							this.wwr = WWR.New(wr,uploadstatus);

							// Headers and ServerVariables are read while the original worker
							// request is still in place, ahead of the swap.
							context.Request.Headers.ToString();
							
							context.Request.ServerVariables.ToString();	

							SetWorkerRequest(context.Request,wwr);

							#endregion
						}
						catch(Exception e)
						{
							// A failed wrap is not fatal: wwr stays null, so later handlers use
							// the standard ASP.NET request data.
							wwr = null;
							this.wwrerr = e;
						}
					}
				}
				
				// Progress polls are always handled here. Other requests wait for
				// AcquireRequestState when AllowSession is "true", so session state is available
				// to them.
				if(AppSettingsAllowSession != "true" || checkstatus == "True")
				{
					HandleBeginRequest(context);
				}
			}
		}

		/// <summary>
		/// Counterpart of the delayed path in BeginInvokeCompleted; polls are excluded because they
		/// were already handled there.
		/// </summary>
		private void Application_AcquireRequestState(object sender, EventArgs e)
		{

			if(AppSettingsAllowSession == "true")
			{
				HttpContext context = ((HttpApplication)sender).Context;

				string checkstatus = Util.GetUploadParam(context,"CheckUploadStatus");
				if(checkstatus!="True")
				{
					HandleBeginRequest(context);
				}

			}
		}
		
		private static void SetWorkerRequest(HttpRequest req,HttpWorkerRequest wr)
		{
		}

		/// <summary>
		/// Tracks a provider on the module instance registered in Items so that EndRequest disposes
		/// it. When no module is registered for the request, the provider is not tracked.
		/// </summary>
		internal static void AddProviderToDispose(HttpContext context,UploaderProvider p)
		{
			UploadModule um = (UploadModule)context.Items[typeof(UploadModule)];
			if(um!=null){
				if(um._providers==null)um._providers = new ArrayList();
				um._providers.Add(p);
			}

		}

		private void Application_EndRequest(object sender, EventArgs e)
		{
			try
			{
				HttpContext context = ((HttpApplication)sender).Context;
				if(_providers!=null)
				{
					// Providers already disposed by their callers are skipped.
					foreach(UploaderProvider p in _providers)
					{
						if(!p.IsDisposed)p.Dispose();
					}
				}

				StreamManager sm = (StreamManager)context.Items[typeof(StreamManager)];
				if(sm!=null)
				{
					sm.Dispose();
				}
			}
			finally
			{
				// Impersonation state is cleared even if disposal throws.
				ImpersonateHelper.ClearCurrentState();
			}
		}

		/// <summary>
		/// Static and synchronized because the upload post and its polling requests run on
		/// different requests and module instances but must share live progress records.
		/// </summary>
		static Hashtable statustable = Hashtable.Synchronized(new Hashtable());
	}

}
