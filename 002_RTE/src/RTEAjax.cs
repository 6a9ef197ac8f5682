using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Xml;
using System.IO;
using System.Reflection;
using System.Text;
using System.Collections;
using System.Globalization;
using System.Text.RegularExpressions;

namespace RTE
{
	/// <summary>
	/// RTEAjax is a helper class for raising asynchronous response 
	/// for AJAX client.
	/// The class maintain a simple framework to invoke server method on client.
	/// To use this call, a control defines some method with attribute "RTEAjaxMethodAttribute";
	/// then, the generated client proxy control will be able to call the  
	/// "marked methods" on server.
	/// Example:
	/// <code>
	/// using System;
	/// using System.Web;
	/// using System.Web.UI;
	/// 
	/// public class Sample : Control
	/// {
	/// 	[RTEAjaxMethodAttribute()]
	/// 	public int AddOne(int i)
	///		{
	///			return i + 1;
	///		}
	/// 
	///		[RTEAjaxMethodAttribute()]
	///		public DateTime GetServerTime(DateTime now)
	///		{
	///			return DateTime.Now;
	///		}
	/// }
	/// </code>
	/// </summary>
	internal class RTEAjax
	{
		/// <summary>
		/// True when the current request is a POST whose raw URL contains "RTEAjaxInvoke"; only
		/// such requests are dispatched to marked methods.
		/// </summary>
		public static bool IsAjaxRequest
		{
			get
			{
				return GetIsAjaxRequest(HttpContext.Current);
			}
		}

		/// <summary>
		/// Register a page for ajax call. 
		/// Only a registered page will be able to invoke server method from client.
		/// </summary>
		/// <param name="page"></param>
		public static void Register(System.Web.UI.Page page)
		{
			if (page == null) 
				throw new ArgumentNullException("page");
			Instance.AddControl(page);
		}

		public static void GetAsyncExpression(System.Web.UI.Control ctrl, string method)
		{
			
		}
		
		public static void Register(System.Web.UI.Control ctrl)
		{
			if (ctrl == null) 
				throw new ArgumentNullException("ctrl");
			
			if (ctrl.Page == null)
				throw new ArgumentNullException("ctrl.Page");

			Instance.AddControl(ctrl);
		}

		/// <summary>
		/// One RTEAjax per request, kept in HttpContext.Items under its own type, so every control
		/// registered during the request shares the same instance and the same list.
		/// </summary>
		internal static RTEAjax Instance
		{
			get
			{
				HttpContext context = HttpContext.Current;
				RTEAjax rtn = (RTEAjax)context.Items[typeof(RTEAjax)];
				if (rtn == null)
				{
					rtn = new RTEAjax(context);
					context.Items[typeof(RTEAjax)] = rtn;
				}
				return rtn;
			}
		}

		/// <summary>
		/// Returns null unless the page this instance was initialized for is handling an ajax
		/// invoke, so callers must null-check before use, e.g. before AddControlToRefresh.
		/// </summary>
		public static RTEAjax Current
		{
			get
			{
				RTEAjax rtn = RTEAjax.Instance;
				
				if (rtn._isajaxcall) 
					return rtn;
				else
					return null;
			}
		}
		
		//---------------------------------------------------------------------

		private HttpContext _context;
		private HttpRequest request;
		private HttpResponse response;
		
		private ArrayList _controls;
		private Page _page;
		
		/// <summary>The form found in the registered page.</summary>
		private HtmlControl __form;

		private XmlElement xeresponse;

		private RTEAjax(HttpContext context)
		{
			_context = context;
			request = context.Request;
			response = context.Response;
		}
		
		/// <summary>
		/// Add control to ajax call group
		/// </summary>
		/// <param name="ctrl"></param>
		private void AddControl(System.Web.UI.Control ctrl)
		{
			// Registering the same control twice is a no-op; _controls is null until the first
			// control arrives, which is why the check guards against null.
			if (_controls != null && _controls.Contains(ctrl))
				return;

			EnsureInitForPage(ctrl);
			_controls.Add(ctrl);
		}

		/// <summary>
		/// Initialize for the ctrl's parent page.
		/// </summary>
		/// <param name="ctrl"></param>
		private void EnsureInitForPage(System.Web.UI.Control ctrl)
		{
			// A Page registers itself; any other control is grouped under its parent page.
			Page pg = (ctrl as Page);
			if (pg == null) pg = ctrl.Page;
			if (_page != null)
			{
				// Switching to a different page re-runs InitForPage, which replaces _controls and
				// drops every control registered for the previous page.
				if (_page != pg)
				{
					_page = pg;
					InitForPage();
				}
			}
			else
			{
				_page = pg;
				InitForPage();
			}
		}

		private bool _isajaxcall = false;

		/// <summary>
		/// PreRender is hooked on every request so the script block and ajax dispatch share one
		/// entry point; the Error hook is added only for ajax calls so normal pages keep their
		/// usual error handling.
		/// </summary>
		private void InitForPage()
		{
			__form = FindForm(_page);
			_isajaxcall = GetIsAjaxRequest(_context);
			_controls = new ArrayList();
			
			_page.PreRender += new EventHandler(_page_PreRender);
			if (_isajaxcall)
			{
				_page.Error += new EventHandler(_page_Error);
			}
		}
		
		/// <summary>
		/// A form is required if use ajax
		/// </summary>
		/// <returns></returns>
		private HtmlControl GetForm()
		{
			if (__form == null) throw new Exception("Form not found");
			return __form;
		}
		
		/// <summary>
		/// Find a form among this control's children recursively.
		/// </summary>
		/// <param name="ctrl"></param>
		/// <returns></returns>
		private static HtmlControl FindForm(Control ctrl)
		{
			//find the best match first
			foreach (Control c in ctrl.Controls)
			{
				HtmlControl h = (c as HtmlControl);
				if (h != null && h.TagName.ToLower() == "form") return h;
			}
			//recursively find
			foreach (Control c in ctrl.Controls)
			{
				HtmlControl f = FindForm(c);
				if (f != null) return f;
			}
			
			//not found
			return null;
		}

		private class RenderContextCtrl : Control
		{
			public event EventHandler Rendering;
			protected override void Render(HtmlTextWriter writer)
			{
				if (Rendering != null) Rendering(this, EventArgs.Empty);
			}
		}
		private class RenderContextForm : HtmlForm
		{
			protected override void Render(HtmlTextWriter writer)
			{
				RenderChildren(writer);
			}
		}

		/// <summary>
		/// The error is cleared before writing so ASP.NET does not render its own error page over
		/// the XML; Response.End stops the rest of the page pipeline.
		/// </summary>
		private void _page_Error(object sender, EventArgs e)
		{
			Exception err = _context.Error;
			_context.ClearError();
			HandlePageError(err);
			_context.Response.End();
		}
		
		private void _page_PreRender(object sender, EventArgs e)
		{
			// PreRender can bubble from other pages, so only the page this instance was set up for
			// may trigger the invoke.
			if (_page != sender) return;
			
			if (_isajaxcall)
			{
				// Replacing the page render method means the normal HTML is never produced; the
				// XML result is written instead.
				_page.SetRenderMethodDelegate(new RenderMethod(_page_RenderMethod));
				Invoke();
			}
		}
		public void WriteScript(System.Web.UI.HtmlTextWriter writer, string clientfolder)
		{
			StringBuilder scripts = new StringBuilder();
			
			GenerateScript(scripts, clientfolder);

			writer.Write(scripts.ToString());
		}
		
		private void GenerateScript(StringBuilder scripts, string clientfolder)
		{
			// Emits a global RTEAjaxData object listing each registered control with its IDs and
			// callable methods for the client proxy.
			scripts.Append("\r\n<script type='text/javascript'><!--\r\n");
			scripts.Append("var RTEAjaxData={");

			scripts.Append("Controls:[\r\n\t");
			for (int i = 0; i < _controls.Count; i++)
			{
				if (i != 0) scripts.Append("\r\n\t,");
				
				Control ctrl = (Control)_controls[i];
				GenerateControlData(scripts, ctrl);
			}
			
			scripts.Append("\r\n]");
			
			scripts.Append("}");
			scripts.Append(";\r\n--></script>");
		}
		/// <summary>
		/// Static cache keyed by assembly-qualified type name, shared by all requests, so a type's
		/// method list is reflected only once per application.
		/// </summary>
		private static Hashtable _ctrlMethodScripts = new Hashtable();
		private static void GenerateControlData(StringBuilder scripts, Control ctrl)
		{
			scripts.Append("{");
			scripts.Append("ClientID:'").Append(ctrl.ClientID).Append("'");
			scripts.Append(",UniqueID:'").Append(ctrl.UniqueID).Append("'");
			
			if (ctrl is Page)
			{
				scripts.Append(",IsPage:true");
			}
			
			scripts.Append(",Methods:[");			
			scripts.Append(GenerateControlMethods(ctrl));
			scripts.Append("]");//end of Methods

			scripts.Append("}");
		}
		/// <summary>
		/// Yields entries like ['AddOne',1]: the name and parameter count of each public instance
		/// method marked with RTEAjaxMethodAttribute.
		/// </summary>
		private static string GenerateControlMethods(Control ctrl)
		{
			string ctype = ctrl.GetType().AssemblyQualifiedName;

			string rtn = (string)_ctrlMethodScripts[ctype];
			if (rtn != null) return rtn;
			
			StringBuilder sb = new StringBuilder();
			int methodindex = -1;
			foreach (MethodInfo mif in ctrl.GetType().GetMethods(BindingFlags.Public | BindingFlags.Instance))
			{
				object[] attrs = mif.GetCustomAttributes(typeof(RTEAjaxMethodAttribute), true);
				if (attrs == null || attrs.Length == 0) 
					continue;

				RTEAjaxMethodAttribute attr = (RTEAjaxMethodAttribute)attrs[0];
				
				methodindex++;
				if (methodindex != 0)
					sb.Append(",");
				sb.Append("['").Append(mif.Name).Append("'");
				sb.Append(",").Append(mif.GetParameters().Length);

				sb.Append("]");
			}
			rtn = sb.ToString() ;
			_ctrlMethodScripts[ctype] = rtn;
			return rtn;
		}
		
		/// <summary>
		/// Clears anything already buffered so the response body is only the XML document.
		/// </summary>
		private void _page_RenderMethod(HtmlTextWriter htw, Control ctrl)
		{
			response.ClearContent();
			Render();
			response.End();
		}
		
		/// <summary>
		/// provide context for render the form. not available at Page_Load.
		/// </summary>
		private class NullTextWriter : TextWriter
		{
			public override Encoding Encoding
			{
				get	{return Encoding.UTF8;}
			}
		}

		/// <summary>
		/// Produces
		/// &lt;ajax&gt;&lt;response&gt;&lt;result/&gt;&lt;arg/&gt;...&lt;/response&gt;&lt;/ajax&gt;
		/// on success, or &lt;ajax&gt;&lt;exception/&gt;&lt;/ajax&gt; when the invoke failed.
		/// </summary>
		internal void Render()
		{
			XmlDocument xd = new XmlDocument();
			xd.LoadXml("<ajax />");
			if (_err != null) 
			{
				//if error occurs, just send the err as ajax result.
				AddError(_err, xd);
			}
			else
			{
					xeresponse = xd.CreateElement("response");
					
					XmlElement xe = xd.CreateElement("result");
					ClientType.FromObject(_retval).FormatElement(xe);
					xeresponse.AppendChild(xe);
					
					//replace back the ref/out values.
					for (int i = 0; i < _args.Length; i++)
					{
						xe = xd.CreateElement("arg");
						ClientType.FromObject(_args[i]).FormatElement(xe);
						xeresponse.AppendChild(xe);
					}
					xd.DocumentElement.AppendChild(xeresponse);

					HtmlControl form = GetForm();
					form.SetRenderMethodDelegate(new RenderMethod(_Render_RenderForm));
					form.RenderControl(new HtmlTextWriter(new RTEAjax.NullTextWriter()));
			}
			
			RenderXmlResponse(xd);
		}
		
		private void _Render_RenderForm(System.Web.UI.HtmlTextWriter writer, System.Web.UI.Control form)
		{
			//attach explicit refresh requested controls
			if (_refreshs != null)
			{
				XmlDocument xd = xeresponse.OwnerDocument;
				for (int i = 0; i < _refreshs.Count; i++)
				{
					Control ctrl = (Control)_refreshs[i];
					XmlElement xerefresh = xd.CreateElement("refresh");
					xerefresh.SetAttribute("cid", ctrl.ClientID);
					xerefresh.SetAttribute("uid", ctrl.UniqueID);
					
					StringWriter sw = new StringWriter();
					HtmlTextWriter htw = new HtmlTextWriter(sw);
					ctrl.RenderControl(htw);
					xerefresh.SetAttribute("html", sw.ToString());
					
					xeresponse.AppendChild(xerefresh);
				}
			}

			//refresh the rest controls
			HtmlTextWriter __writer = new HtmlTextWriter(new RTEAjax.NullTextWriter());
			// Every form child is rendered into a discarding writer so controls run their render
			// logic without any HTML being sent.
			foreach (Control c in GetForm().Controls)
			{
				c.RenderControl(__writer);
			}

		}
		
		/// <summary>
		/// Any failure here, including a missing field, unknown method or exception thrown by the
		/// target, is stored in _err and reported as XML rather than thrown.
		/// </summary>
		internal void Invoke()
		{
			try
			{
				UploaderProject.CheckGeneralLicense();
				_ctrl = GetControl();
				_minfo = GetMethod();
				_args = GetArguments();
				_retval = _minfo.Invoke(_ctrl, _args);
			}
			catch (Exception err)
			{
				_err = err;
			}
		}
		
		
		private Control _ctrl;
		public Control Target
		{
			get	
			{
				return _ctrl;
			}
		}
		
		
		private MethodInfo _minfo;
		public string Method
		{
			get	
			{
				return _minfo.Name;
			}
		}
		
		
		private RTEAjaxMethodAttribute _methodAttr;
		public RTEAjaxMethodAttribute MethodAttribute
		{
			get	
			{
				return _methodAttr;
			}
		}
		
		
		private object[] _args;
		public object[] Arguments
		{
			get	
			{
				return _args;
			}
		}
		
		
		private object _retval;
		public object ReturnValue
		{
			get	
			{
				return _retval;
			}
			set
			{
				_retval = value;
			}
		}
		
		
		private Exception _err;
		public Exception Error
		{
			get	
			{
				return _err;
			}
			set
			{
				_err = value;
			}
		}

		#region parse invoking data
		private object[] GetArguments()
		{
			string sz = request.Form["RTEAjaxInvoke_Arguments"];
			if (sz == null) throw new ArgumentNullException("RTEAjaxInvoke_Arguments");
			
			//replace escaped values.
			StringBuilder sb = new StringBuilder(sz);
			// Decodes the client escaping. "-0" must be replaced last; e.g. "-05" becomes "-5" and
			// is not turned into a quote.
			sb
				.Replace("-5", "\"")
				.Replace("-4", "'")
				.Replace("-3", "&")
				.Replace("-2", ">")
				.Replace("-1", "<")
				.Replace("-0", "-")
				;
			
			//allow argument to be null (no argument)
			XmlDocument xdparams = new XmlDocument();
			// A null resolver stops the argument XML from loading external entities or DTDs.
			xdparams.XmlResolver = null;
			// Wrapping in <args> lets an empty field parse as a document with zero arguments.
			sb.Insert(0,"<args>");
			sb.Append("</args>");
			xdparams.LoadXml(sb.ToString());
			XmlNodeList nl = xdparams.DocumentElement.SelectNodes("arg");
			ParameterInfo[] pars = _minfo.GetParameters();
			// Arguments are matched by position, so the count must equal the parameter count
			// exactly.
			if (nl.Count != pars.Length) throw new Exception(_minfo.Name + " Requires " + pars.Length + " Parameters");

			//convert client value to server value
			object[] rtn = new object[nl.Count];
			for (int i = 0; i < rtn.Length; i++)
			{
				rtn[i] = ClientType.ParseXmlElement((XmlElement)nl[i]).ChangeToType(pars[i].ParameterType);
			}
			return rtn;
		}
		
		private Control GetControl()
		{
			string ctrlid = request.Form["RTEAjaxInvoke_Control"];
			if (ctrlid == null) throw new ArgumentNullException("RTEAjaxInvoke_Control");
			// An empty ID or the page's own UniqueID targets the page itself.
			Control ctrl = (ctrlid == "" || ctrlid == _page.UniqueID) ? _page : _page.FindControl(ctrlid);
			if (ctrl == null) throw new Exception("Control '" + ctrlid + "' Not Found");
			return ctrl;
		}
		private MethodInfo GetMethod()
		{
			string methodname = request.Form["RTEAjaxInvoke_Method"];
			if (methodname == null) throw new ArgumentNullException("RTEAjaxInvoke_Method");
			// Lookup is by name only; an overloaded name makes GetMethod throw an ambiguity error.
			MethodInfo mif = _ctrl.GetType().GetMethod(methodname, BindingFlags.Public | BindingFlags.Instance);
			if (mif == null) throw new Exception("Method '" + methodname + "' Not Found On Control:" + _ctrl.UniqueID);
			object[] attrs = mif.GetCustomAttributes(typeof(RTEAjaxMethodAttribute), true);
			if (attrs == null || attrs.Length == 0) throw new Exception("Method '" + methodname + "' Does Not Mark As [RTEAjaxMethodAttribute]");
			_methodAttr = (RTEAjaxMethodAttribute)attrs[0];
			return mif;
		}
		#endregion
		
		#region generate and render result
		private static void AddError(Exception err, XmlDocument xd)
		{
			// Reflection wraps exceptions thrown by the target method, so the inner one is
			// reported.
			if (err is TargetInvocationException) err = err.InnerException;
			XmlElement xeerr = xd.CreateElement("exception");
			xeerr.SetAttribute("t", err.GetType().FullName);
			xeerr.SetAttribute("message", err.Message);
			xeerr.SetAttribute("stacktrace", err.StackTrace);
			xeerr.InnerText = err.ToString();
			xd.DocumentElement.AppendChild(xeerr);
		}

		private bool SendAsGzip()
		{
			return false;
		}
		
		/// <summary>
		/// Turns a captured hex code into a decimal character reference, e.g. "41" becomes
		/// "&amp;#65;".
		/// </summary>
		private static string _ReplaceXHEx(Match match)
		{
			int val = int.Parse(match.Groups[1].Value, NumberStyles.HexNumber);
			return "&#" + val + ";";
		}

		private void RenderXmlResponse(XmlDocument xd)
		{
			// Expires 0 and NoCache stop browsers or proxies from reusing an earlier invoke
			// result.
			response.Expires = 0;
			response.Cache.SetCacheability(HttpCacheability.NoCache);
			response.ContentEncoding = Encoding.UTF8;
			response.ContentType = "text/xml";
			string xml = xd.OuterXml;
			// The gzip branch is only considered above 4096 characters of XML.
			if (xml.Length > 4096 && SendAsGzip())
			{
				response.AddHeader("Content-Encoding", "gzip");
				byte[] bytes = RTE.Impl.GZip.Zip(Encoding.UTF8.GetBytes(xml));
				response.AddHeader("Content-Length", bytes.Length.ToString());
				response.AddHeader("RTE-Zip-Mode","1");
				response.BinaryWrite(bytes);
			}
			else
			{
				response.Write(xml);
			}
		}
		
		private static string ZipLevel1(string xmlstring, XmlDocument xd)
		{
			return xmlstring;
		}

		internal void HandlePageError(Exception err)
		{
			XmlDocument xd = new XmlDocument();
			xd.LoadXml("<ajax />");
			AddError(err, xd);
			RenderXmlResponse(xd);
		}
		#endregion

		#region refresh mechanism
		/// <summary>
		/// By default, the entire form will be refreshed on client. 
		/// the way that we render is to renderform into TextWriter.Null and the client receive rendered form.
		///  therefore, for something like a GridView control, there will be no updating of the rendered state.
		/// By calling this method, you can explicitly add a control to be refreshed.
		/// Normally <code>RTE.RTEAjax.Current</code> is available at time of method call and you can do
		/// the this like:
		/// <code>
		/// RTE.RTEAjax.Current.AddControlToRefresh(this.GridView1);
		/// </code>
		/// </summary>
		/// <param name="ctrl"></param>
		public void AddControlToRefresh(System.Web.UI.Control ctrl)
		{
			if (ctrl == null) throw new ArgumentNullException("ctrl");
			if (ctrl is Page) throw new Exception("Unable to refresh a Page!");
			if (ctrl.ID == null || ctrl.ID == "") throw new Exception("Control '" + ctrl.UniqueID + "' Must Has ID To Be Refresh!");
			
			// Duplicates are ignored; disposing a control removes it from the list so it is not
			// rendered after disposal.
			if (!_refreshs.Contains(ctrl)) 
			{
				_refreshs.Add(ctrl);
				ctrl.Disposed += new EventHandler(_AddControlToRefresh_Dispose);
			}
		}
		
		private ArrayList _refreshs = new ArrayList();
		
		private void _AddControlToRefresh_Dispose(object sender, EventArgs args)
		{
			//remove the control to refresh
			_refreshs.Remove(sender);
		}
		#endregion



		/// <summary>
		/// Returns true only when this request is an ajax invoke aimed at this control's UniqueID;
		/// the response has then been written and ended.
		/// </summary>
		public static bool MvcInit(System.Web.UI.Control ctrl, HttpContext context)
		{
			if (!GetIsAjaxRequest(context)) 
				return false;

			string ctrlid = context.Request.Form["RTEAjaxInvoke_Control"];
			if (ctrlid != ctrl.UniqueID) 
				return false;

			RTEAjax.Instance.MvcExecute(ctrl, context);
			return true;
		}
		
		private static bool GetIsAjaxRequest(HttpContext context)
		{
			return context.Request.HttpMethod == "POST" 
				&& context.Request.RawUrl.IndexOf("RTEAjaxInvoke") != -1;
		}

		/// <summary>
		/// Same flow as Invoke plus Render, but the target is the given control rather than one
		/// found in a page.
		/// </summary>
		private void MvcExecute(Control ctrl, HttpContext context)
		{
			try
			{
				UploaderProject.CheckGeneralLicense();
				_ctrl = ctrl;
				_minfo = GetMethod();
				_args = GetArguments();
				_retval = _minfo.Invoke(_ctrl, _args);
			}
			catch (Exception err)
			{
				_err = err;
			}
			
			System.Xml.XmlDocument xd = new System.Xml.XmlDocument();
			xd.LoadXml("<ajax />");
			if (_err != null) 
			{
				//if error occurs, just send the err as ajax result.
				AddError(_err, xd);
			}
			else
			{
					xeresponse = xd.CreateElement("response");
					
					System.Xml.XmlElement xe = xd.CreateElement("result");
					ClientType.FromObject(_retval).FormatElement(xe);
					xeresponse.AppendChild(xe);
					
					//replace back the ref/out values.
					for (int i = 0; i < _args.Length; i++)
					{
						xe = xd.CreateElement("arg");
						ClientType.FromObject(_args[i]).FormatElement(xe);
						xeresponse.AppendChild(xe);
					}
					xd.DocumentElement.AppendChild(xeresponse);
			}

			response.ClearContent();
			RenderXmlResponse(xd);
			response.End();
		}

	}

	/// <summary>
	/// Mark a method that available for remote invoking.
	/// </summary>
	[AttributeUsage(AttributeTargets.Method)]
	internal class RTEAjaxMethodAttribute : Attribute
	{
		public RTEAjaxMethodAttribute()
		{
		}
		
		private RTEAjaxMethodBehavior _behavior;
		public RTEAjaxMethodBehavior Behavior
		{
			get
			{
				return _behavior;
			}
			set
			{
				_behavior = value;
			}
		}
	}
}
