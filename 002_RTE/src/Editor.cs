/*
 * Keeps rich or plain text in Text (view state) and carries it through postbacks as a URL-encoded
 * hidden value that LoadPostData decodes, turns from BBCode into HTML where needed and filters,
 * raising TextChanged when the stored value differs. The Save button either submits a field named
 * UniqueID$save, which LoadPostData turns into a RaisePostBackEvent call, or posts back with the
 * argument "save"; both raise SaveButtonClick. IsRich is the one switch that picks the
 * contentEditable box or the textarea, the toolbar buttons and the innerHTML or value read on
 * submit, so rendering and posting always agree. LoadRTF, LoadText, SaveRTF and SaveFile move Text
 * to and from files.
 */
using System;
using System.Collections.Specialized;
using System.ComponentModel;
using System.IO;
using System.Text;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace RTE
{
	/// <summary>
	/// The rich-text editor control. It renders an editing area holding Text (a contentEditable
	/// box, or a textarea for the Simple and BBCode render modes and for text loaded by LoadText)
	/// and a toolbar with a Save button. Before every submit the client copies the edited content,
	/// URL-encoded, into a hidden field named UniqueID, so every postback brings the content back;
	/// posted HTML passes RTEFilter (and ConvertToXml when ConvertToXHTML is set).
	/// </summary>
	[Designer(typeof(RTE.Design.RichTextEditorDesigner))]
	[DefaultProperty("Text"), DefaultEvent("SaveButtonClick"), ValidationProperty("Text")]
	[ToolboxData("<{0}:Editor runat=\"server\"></{0}:Editor>")]
	public partial class Editor : WebControl, IPostBackDataHandler, IPostBackEventHandler
	{
		/// <summary>
		/// Keys into the control's Events list; being static, one key per event serves every
		/// editor, while each control keeps its own handlers.
		/// </summary>
		private static readonly object EventSaveButtonClick = new object();
		private static readonly object EventTextChanged = new object();
		private static readonly object EventFilterHTML = new object();

		/// <summary>True once LoadPostData has taken the content of this request's post.</summary>
		private bool _posted;

		/// <summary>
		/// The outer element is a div; RenderContents writes the toolbar, the editing area and the
		/// hidden field inside it.
		/// </summary>
		public Editor()
			: base(HtmlTextWriterTag.Div)
		{
		}

		#region properties
		[Bindable(true), DefaultValue("")]
		public string Text
		{
			// A missing entry reads as "", so Text is never null when read, even after being set
			// to null.
			get { object o = ViewState["Text"]; return o == null ? "" : (string)o; }
			set { ViewState["Text"] = value; }
		}

		[DefaultValue(RTERenderMode.RichOrSimple)]
		public RTERenderMode RenderMode
		{
			get { object o = ViewState["RenderMode"]; return o == null ? RTERenderMode.RichOrSimple : (RTERenderMode)o; }
			set { ViewState["RenderMode"] = value; }
		}

		[DefaultValue(RTESaveButtonMode.Default)]
		public RTESaveButtonMode SaveButtonMode
		{
			get { object o = ViewState["SaveButtonMode"]; return o == null ? RTESaveButtonMode.Default : (RTESaveButtonMode)o; }
			set { ViewState["SaveButtonMode"] = value; }
		}

		[DefaultValue("Save")]
		public string SaveButtonText
		{
			get { object o = ViewState["SaveButtonText"]; return o == null ? "Save" : (string)o; }
			set { ViewState["SaveButtonText"] = value; }
		}

		[DefaultValue(false)]
		public bool AllowScriptCode
		{
			get { object o = ViewState["AllowScriptCode"]; return o == null ? false : (bool)o; }
			set { ViewState["AllowScriptCode"] = value; }
		}

		[DefaultValue(false)]
		public bool EditCompleteDocument
		{
			get { object o = ViewState["EditCompleteDocument"]; return o == null ? false : (bool)o; }
			set { ViewState["EditCompleteDocument"] = value; }
		}

		[DefaultValue(true)]
		public bool UseHTMLEntities
		{
			get { object o = ViewState["UseHTMLEntities"]; return o == null ? true : (bool)o; }
			set { ViewState["UseHTMLEntities"] = value; }
		}

		[DefaultValue(false)]
		public bool ConvertToXHTML
		{
			get { object o = ViewState["ConvertToXHTML"]; return o == null ? false : (bool)o; }
			set { ViewState["ConvertToXHTML"] = value; }
		}

		[DefaultValue(RTEURLType.Default)]
		public RTEURLType URLType
		{
			get { object o = ViewState["URLType"]; return o == null ? RTEURLType.Default : (RTEURLType)o; }
			set { ViewState["URLType"] = value; }
		}

		/// <summary>Set by LoadText: the content is plain text, edited in a textarea and never filtered.</summary>
		private bool PlainTextMode
		{
			get { object o = ViewState["PlainTextMode"]; return o == null ? false : (bool)o; }
			set { ViewState["PlainTextMode"] = value; }
		}

		private bool IsRich
		{
			get
			{
				RTERenderMode m = RenderMode;
				// Example: RenderMode RichOrSimple after LoadText gives false (a textarea), as do
				// Simple and BBCode.
				return !PlainTextMode && m != RTERenderMode.Simple && m != RTERenderMode.BBCode;
			}
		}
		#endregion

		#region events
		public event EventHandler SaveButtonClick
		{
			add { Events.AddHandler(EventSaveButtonClick, value); }
			remove { Events.RemoveHandler(EventSaveButtonClick, value); }
		}

		public event EventHandler TextChanged
		{
			add { Events.AddHandler(EventTextChanged, value); }
			remove { Events.RemoveHandler(EventTextChanged, value); }
		}

		/// <summary>Raised for posted HTML after RTEFilter; the handler may change HtmlCode.</summary>
		public event RTEFilterEventHandler FilterHTML
		{
			add { Events.AddHandler(EventFilterHTML, value); }
			remove { Events.RemoveHandler(EventFilterHTML, value); }
		}

		protected virtual void OnSaveButtonClick(EventArgs e)
		{
			EventHandler h = (EventHandler)Events[EventSaveButtonClick];
			if (h != null) h(this, e);
		}

		protected virtual void OnTextChanged(EventArgs e)
		{
			EventHandler h = (EventHandler)Events[EventTextChanged];
			if (h != null) h(this, e);
		}
		#endregion

		#region load and save
		/// <summary>Loads an RTF file (physical path) as HTML.</summary>
		public void LoadRTF(string path)
		{
			// Cleared so that, after an earlier LoadText, the converted HTML is shown rich and
			// filtered again on postback.
			PlainTextMode = false;
			Text = new RTE.Convertor.RTF.RTF2HTML(File.ReadAllText(path)).HTML;
		}

		/// <summary>Writes Text as RTF to a physical path.</summary>
		public void SaveRTF(string path)
		{
			File.WriteAllText(path, new RTE.Convertor.RTF.HTML2RTF(Text).RTF.ToString(), Encoding.ASCII);
		}

		/// <summary>
		/// Loads a text file (virtual or physical path) for editing as plain text. On a postback
		/// that brought the edited text, that text stays.
		/// </summary>
		public void LoadText(string path)
		{
			PlainTextMode = true;
			// LoadPostData sets _posted before Page_Load for controls declared in markup, so
			// calling LoadText there on a postback keeps the edited text instead of rereading the
			// file.
			if (_posted) return;
			Text = File.ReadAllText(EditorUtility.ProcessPhyPath(Context, this, path));
		}

		/// <summary>Writes Text unchanged to a file (virtual or physical path).</summary>
		public void SaveFile(string path)
		{
			File.WriteAllText(EditorUtility.ProcessPhyPath(Context, this, path), Text);
		}
		#endregion

		#region postback
		bool IPostBackDataHandler.LoadPostData(string postDataKey, NameValueCollection postCollection)
		{
			// The Submit-mode button posts this name; registering makes the page call
			// RaisePostBackEvent with a null argument.
			if (postCollection[UniqueID + "$save"] != null && Page != null)
				Page.RegisterRequiresRaiseEvent(this);
			string posted = postCollection[postDataKey];
			// No hidden field in the post: Text stays and _posted stays false.
			if (posted == null) return false;
			// Reverses the client's encodeURIComponent; the first rendered value is encoded with
			// UrlEncode, so a submit without the sync script returns what was rendered.
			posted = HttpUtility.UrlDecode(posted, Encoding.UTF8);
			if (!PlainTextMode)
			{
				if (RenderMode == RTERenderMode.BBCode)
					posted = BBCodeConverter.BBCode2HTML(posted);
				posted = Filter(posted);
			}
			// Set even when the value is unchanged, since LoadText only needs to know that a post
			// arrived.
			_posted = true;
			// Compared after filtering, so a post that differs only in what the filter removes is
			// unchanged. Returning true makes the page call RaisePostDataChangedEvent, which
			// raises TextChanged.
			if (posted == Text) return false;
			Text = posted;
			return true;
		}

		void IPostBackDataHandler.RaisePostDataChangedEvent()
		{
			OnTextChanged(EventArgs.Empty);
		}

		void IPostBackEventHandler.RaisePostBackEvent(string eventArgument)
		{
			// Null comes from the Submit button through RegisterRequiresRaiseEvent, "save" from
			// the Default button's postback reference.
			if (eventArgument == null || eventArgument == "save")
				OnSaveButtonClick(EventArgs.Empty);
		}

		private string Filter(string html)
		{
			// Order: RTEFilter with this control's options, then XHTML conversion, then the
			// FilterHTML handlers, whose HtmlCode is returned without being filtered again.
			RTEFilter filter = new RTEFilter();
			filter.AllowScriptCode = AllowScriptCode;
			filter.EditCompleteDocument = EditCompleteDocument;
			filter.UseHTMLEntities = UseHTMLEntities;
			filter.URLType = URLType;
			html = filter.Apply(html);
			if (ConvertToXHTML)
				html = EditorUtility.ConvertToXml(html, false, false, EditCompleteDocument);
			RTEFilterEventHandler h = (RTEFilterEventHandler)Events[EventFilterHTML];
			if (h != null)
			{
				RTEFilterEventArgs args = new RTEFilterEventArgs();
				args.HtmlCode = html;
				h(this, args);
				html = args.HtmlCode;
			}
			return html;
		}
		#endregion

		#region render
		partial void RegisterAjax();
		partial void WriteAjaxScript(HtmlTextWriter writer);

		protected override void OnLoad(EventArgs e)
		{
			base.OnLoad(e);
			// Skipped without a page or a live request, as on a design surface.
			if (Page != null && HttpContext.Current != null)
				RegisterAjax();
		}

		/// <summary>Client statement that copies the edited content into the hidden field.</summary>
		private string SyncScript
		{
			get
			{
				// Example: ClientID "Editor1" reads Editor1_area into Editor1_value, the ids
				// written by RenderContents.
				return "var e=document.getElementById('" + ClientID + "_area'),v=document.getElementById('" + ClientID
					+ "_value');if(e&&v)v.value=encodeURIComponent(e." + (IsRich ? "innerHTML" : "value") + ");";
			}
		}

		protected override void OnPreRender(EventArgs e)
		{
			base.OnPreRender(e);
			if (Page == null) return;
			// With a ScriptManager the statement is registered through it, so it is also sent in
			// partial-page updates; the key ClientID gives each editor its own statement.
			ScriptManager sm = ScriptManager.GetCurrent(Page);
			if (sm != null)
				ScriptManager.RegisterOnSubmitStatement(this, typeof(Editor), ClientID, SyncScript);
			else
				Page.ClientScript.RegisterOnSubmitStatement(typeof(Editor), ClientID, SyncScript);
		}

		protected override void RenderContents(HtmlTextWriter writer)
		{
			string text = Text;
			writer.Write("<div class=\"RTE_Toolbar\">");
			if (IsRich)
			{
				// Each button runs execCommand on the current selection and returns false so the
				// form is not submitted; its label is the first letter, e.g. "bold" gives "B".
				foreach (string cmd in new string[] { "bold", "italic", "underline" })
					writer.Write("<button type=\"button\" onclick=\"document.execCommand('" + cmd + "');return false;\">" + cmd.Substring(0, 1).ToUpper() + "</button>");
			}
			RTESaveButtonMode mode = SaveButtonMode;
			// Submit mode needs no script: the posted name alone triggers the event. Default mode
			// copies the content first and then posts back with "save". Any other mode, or Default
			// without a Page, renders no button.
			if (mode == RTESaveButtonMode.Submit)
			{
				writer.Write("<input type=\"submit\" name=\"" + UniqueID + "$save\" value=\"" + HttpUtility.HtmlAttributeEncode(SaveButtonText) + "\" />");
			}
			else if (mode == RTESaveButtonMode.Default && Page != null)
			{
				writer.Write("<input type=\"button\" value=\"" + HttpUtility.HtmlAttributeEncode(SaveButtonText) + "\" onclick=\""
					+ HttpUtility.HtmlAttributeEncode(SyncScript + Page.ClientScript.GetPostBackEventReference(this, "save")) + "\" />");
			}
			writer.Write("</div>");

			// Without a Height the area is a fixed 300px; with one it fills the outer div.
			string size = "width:100%;height:" + (Height.IsEmpty ? "300px" : "100%") + ";box-sizing:border-box;";
			if (IsRich)
			{
				writer.Write("<div id=\"" + ClientID + "_area\" contenteditable=\"true\" style=\"" + size + "overflow:auto;border:1px solid #999;\">");
				// Written as markup so the contentEditable box shows it formatted.
				writer.Write(text);
				writer.Write("</div>");
			}
			else
			{
				// HTML is shown as BBCode here, so the hidden field also carries BBCode and goes
				// back through BBCode2HTML when posted.
				if (!PlainTextMode && RenderMode == RTERenderMode.BBCode)
				{
					RTEFilter filter = new RTEFilter();
					filter.Option = RTEFilterOption.HTML2BBCode;
					text = filter.Apply(text);
				}
				writer.Write("<textarea id=\"" + ClientID + "_area\" style=\"" + size + "\" rows=\"20\" cols=\"80\">");
				// Encoded so the textarea shows the characters literally, e.g. "<b>" as text.
				writer.Write(HttpUtility.HtmlEncode(text));
				writer.Write("</textarea>");
			}
			// Its name is UniqueID, which the page hands to LoadPostData as postDataKey.
			writer.Write("<input type=\"hidden\" id=\"" + ClientID + "_value\" name=\"" + UniqueID + "\" value=\""
				+ HttpUtility.UrlEncode(text, Encoding.UTF8) + "\" />");
			WriteAjaxScript(writer);
		}

		internal string GetDesignTimeHtmlInternal()
		{
			// Text is shown as markup; an empty editor shows a placeholder with its encoded ID.
			return "<div style=\"border:1px solid #999;padding:4px;min-height:100px\">" + (Text.Length > 0 ? Text : "RTE.Editor " + HttpUtility.HtmlEncode(ID)) + "</div>";
		}
		#endregion
	}
}
