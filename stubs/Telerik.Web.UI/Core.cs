// Stand-in for Telerik UI for ASP.NET AJAX (not served here): page infrastructure, ajax, text box,
// button, captcha and windows, written on System.Web. Only what DraleLia's code and markup use.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Configuration;
using System.IO;
using System.Text;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Telerik.Web.UI
{
    /// <summary>Shared helpers: skin CSS class, the one client script per page, JS strings.</summary>
    internal static class Rad
    {
        static string script;
        public static string Skin(string own)
        {
            string managed = RadSkinManager.GetCurrent(HttpContext.Current?.Handler as Page)?.Skin;
            return !string.IsNullOrEmpty(own) ? own : !string.IsNullOrEmpty(managed) ? managed : ConfigurationManager.AppSettings["Telerik.Skin"] ?? "Default";
        }
        /// <summary>
        /// Only the class names are emitted in this stub. No skin stylesheet is registered, unlike
        /// Telerik, which adds the embedded CSS of the chosen skin.
        /// </summary>
        public static string Css(string kind, string skin, string css) =>
            ("Rad" + kind + " Rad" + kind + "_" + Skin(skin) + " " + css).Trim();
        public static void Script(Control c)
        {
            if (c.Page == null) return;
            if (script == null)
                using (var r = new StreamReader(typeof(Rad).Assembly.GetManifestResourceStream("Telerik.Web.UI.client.js")))
                    script = r.ReadToEnd();
            c.Page.ClientScript.RegisterClientScriptBlock(typeof(Rad), "rad", script, true);
        }
        public static void Startup(Control c, string js)
        {
            Script(c);
            c.Page.ClientScript.RegisterStartupScript(typeof(Rad), c.UniqueID + "$" + js.GetHashCode(), js, true);
        }
        public static string Js(string s) => s == null ? "null" : HttpUtility.JavaScriptStringEncode(s, true);
        public static bool TextArea(TextBox t, HtmlTextWriter w)
        {
            if (t.TextMode != TextBoxMode.MultiLine) return false;
            t.RenderBeginTag(w);
            w.InnerWriter.Write("\r\n" + HttpUtility.HtmlEncode(t.Text));
            t.RenderEndTag(w);
            return true;
        }
        public static string Js(int? i) => i.HasValue ? i.Value.ToString() : "null";
    }

    public enum SelectionOnFocus { None, CaretToBeginning, CaretToEnd, SelectAll }

    /// <summary>Declarable in every form; emits the shared client script.</summary>
    public class RadScriptManager : Control
    {
        protected override void OnPreRender(EventArgs e) { base.OnPreRender(e); Rad.Script(this); }
    }

    /// <summary>Gives its Skin to the page's Rad controls that set none of their own.</summary>
    public class RadSkinManager : Control
    {
        public virtual string Skin { get; set; }
        public static RadSkinManager GetCurrent(Page page) => page?.Items[typeof(RadSkinManager)] as RadSkinManager;
        protected override void OnInit(EventArgs e) { base.OnInit(e); Page.Items[typeof(RadSkinManager)] = this; }
    }

    /// <summary>Plain container for client code blocks.</summary>
    public class RadCodeBlock : Control { }

    public class RadAjaxLoadingPanel : Panel
    {
        public string Skin { get; set; }
        public int InitialDelayTime { get; set; }
        public bool Transparency { get; set; }
        /// <summary>
        /// Renders nothing at all in this stub, unlike Telerik, where the loading panel is shown
        /// over the updated controls while an AJAX request runs.
        /// </summary>
        protected override void Render(HtmlTextWriter w) { }
    }

    /// <summary>Container; AJAX degrades to full postbacks.</summary>
    public class RadAjaxPanel : Panel
    {
        public string LoadingPanelID { get; set; }
        public bool EnableAJAX { get; set; }
    }

    public class AjaxRequestEventArgs : EventArgs
    {
        public AjaxRequestEventArgs(string argument) { Argument = argument; }
        public string Argument { get; }
    }
    public delegate void AjaxRequestEventHandler(object sender, AjaxRequestEventArgs e);

    public class AjaxUpdatedControl
    {
        public string ControlID { get; set; }
        public string LoadingPanelID { get; set; }
        public Unit UpdatePanelHeight { get; set; }
    }
    public class AjaxSetting
    {
        public string AjaxControlID { get; set; }
        [PersistenceMode(PersistenceMode.InnerProperty)]
        public List<AjaxUpdatedControl> UpdatedControls { get; } = new List<AjaxUpdatedControl>();
    }
    public class AjaxClientEvents
    {
        public string OnRequestStart { get; set; }
        public string OnResponseEnd { get; set; }
    }

    /// <summary>Client $find(id).ajaxRequest(arg) posts back and raises AjaxRequest with arg.</summary>
    [ParseChildren(true), PersistChildren(false)]
    public class RadAjaxManager : Control, IPostBackEventHandler
    {
        /// <summary>
        /// AjaxSettings, ClientEvents, DefaultLoadingPanelID and EnableAJAX are only stored in this
        /// stub. An AjaxRequest arrives as a full postback through RaisePostBackEvent, unlike
        /// Telerik, which updates only the listed controls.
        /// </summary>
        [PersistenceMode(PersistenceMode.InnerProperty)]
        public List<AjaxSetting> AjaxSettings { get; } = new List<AjaxSetting>();
        [PersistenceMode(PersistenceMode.InnerProperty)]
        public AjaxClientEvents ClientEvents { get; } = new AjaxClientEvents();
        public string DefaultLoadingPanelID { get; set; }
        public bool EnableAJAX { get; set; }
        public event AjaxRequestEventHandler AjaxRequest;

        protected override void OnPreRender(EventArgs e)
        {
            base.OnPreRender(e);
            Rad.Script(this);
            Page.ClientScript.GetPostBackEventReference(this, "");
            Page.ClientScript.RegisterStartupScript(typeof(Rad), UniqueID, "$rad.ajax(" + Rad.Js(ClientID) + "," + Rad.Js(UniqueID) + ");", true);
        }
        public void RaisePostBackEvent(string eventArgument) => AjaxRequest?.Invoke(this, new AjaxRequestEventArgs(eventArgument));
    }

    [ToolboxData("<{0}:RadTextBox runat=server/>")]
    public class RadTextBox : TextBox
    {
        public string Skin { get; set; }
        public string EmptyMessage { get; set; }
        public SelectionOnFocus SelectionOnFocus
        {
            get => (SelectionOnFocus)(ViewState["sof"] ?? SelectionOnFocus.None);
            set => ViewState["sof"] = value;
        }
        protected override void AddAttributesToRender(HtmlTextWriter w)
        {
            CssClass = Rad.Css("Input", Skin, CssClass);
            // Only SelectAll has an effect in this stub. CaretToBeginning and CaretToEnd render
            // nothing, unlike Telerik, which places the caret accordingly.
            if (SelectionOnFocus == SelectionOnFocus.SelectAll) w.AddAttribute("onfocus", "this.select()");
            if (!string.IsNullOrEmpty(EmptyMessage)) w.AddAttribute("placeholder", EmptyMessage);
            base.AddAttributesToRender(w);
        }
        protected override void Render(HtmlTextWriter w) { if (!Rad.TextArea(this, w)) base.Render(w); }
    }

    /// <summary>A text box whose multi-line text renders without the writer's indentation (Mono puts tabs into the value).</summary>
    internal class PlainTextBox : TextBox
    {
        protected override void Render(HtmlTextWriter w) { if (!Rad.TextArea(this, w)) base.Render(w); }
    }

    /// <summary>A submit button; with AutoPostBack=False only its client handler runs.</summary>
    public class RadButton : Button
    {
        public string Skin { get; set; }
        public bool AutoPostBack { get => (bool)(ViewState["apb"] ?? true); set => ViewState["apb"] = value; }
        public string OnClientClicked { get; set; }
        public string OnClientClicking { get; set; }
        protected override void AddAttributesToRender(HtmlTextWriter w)
        {
            CssClass = Rad.Css("Button", Skin, CssClass);
            string js = "";
            if (!string.IsNullOrEmpty(OnClientClicking)) js += "if($rad.call(" + Rad.Js(OnClientClicking) + ",this,{})===false)return false;";
            if (!string.IsNullOrEmpty(OnClientClicked)) js += "$rad.call(" + Rad.Js(OnClientClicked) + ",this,{});";
            if (!AutoPostBack) { js += "return false;"; UseSubmitBehavior = false; }
            if (js != "") OnClientClick = js + OnClientClick;
            base.AddAttributesToRender(w);
        }
        // Mono's HtmlForm ignores DefaultButton, so the button itself answers Enter in the form.
        protected override void OnPreRender(EventArgs e)
        {
            base.OnPreRender(e);
            string d = Page?.Form?.DefaultButton;
            if (!string.IsNullOrEmpty(d) && (d == UniqueID || d == ID)) Rad.Startup(this, "$rad.defbtn(" + Rad.Js(Page.Form.ClientID) + "," + Rad.Js(ClientID) + ");");
        }
    }

    /// <summary>An image code checked on postback; a validator of the page, valid when hidden.</summary>
    public class RadCaptcha : BaseValidator, IValidator
    {
        static readonly Random rnd = new Random();
        const string Chars = "ABCDEFGHJKLMNPQRSTUVWXYZ23456789";
        bool checkedNow;
        public RadCaptcha() { EnableClientScript = false; ErrorMessage = "Der eingegebene Code ist falsch."; Display = ValidatorDisplay.Dynamic; }
        public string Skin { get; set; }
        public string CaptchaTextBoxLabel { get; set; } = "";
        public string CaptchaTextBoxCssClass { get; set; }
        public int CaptchaMaxLength { get; set; } = 5;
        string Key => "RadCaptcha$" + UniqueID;

        public new bool IsValid
        {
            get { if (!checkedNow && Page != null && Page.IsPostBack) Validate(); return base.IsValid; }
            set => base.IsValid = value;
        }
        void IValidator.Validate() => Validate();
        public new void Validate() { checkedNow = true; base.Validate(); }
        protected override bool ControlPropertiesValid() => true;
        protected override bool EvaluateIsValid()
        {
            var s = Page.Session;
            string code = s[Key] as string, typed = Page.Request.Form[UniqueID + "_code"];
            s.Remove(Key);
            return code != null && typed != null && string.Equals(code, typed.Trim(), StringComparison.OrdinalIgnoreCase);
        }
        protected override void Render(HtmlTextWriter w)
        {
            var sb = new StringBuilder();
            lock (rnd) for (int i = 0; i < CaptchaMaxLength; i++) sb.Append(Chars[rnd.Next(Chars.Length)]);
            string code = sb.ToString();
            Page.Session[Key] = code;
            // This stub draws the code as an inline SVG data URI, with its answer kept in the
            // session under Key. Telerik instead serves the captcha image through its HTTP
            // handler.
            var svg = new StringBuilder("<svg xmlns='http://www.w3.org/2000/svg' width='180' height='50'><rect width='180' height='50' fill='#eee'/>");
            lock (rnd)
            {
                for (int i = 0; i < 6; i++)
                    svg.AppendFormat("<line x1='{0}' y1='{1}' x2='{2}' y2='{3}' stroke='#999'/>", rnd.Next(180), rnd.Next(50), rnd.Next(180), rnd.Next(50));
                for (int i = 0; i < code.Length; i++)
                    svg.AppendFormat("<text x='{0}' y='35' font-size='28' font-family='monospace' transform='rotate({1} {0} 30)' fill='#333'>{2}</text>", 12 + i * 32, rnd.Next(-25, 25), code[i]);
            }
            svg.Append("</svg>");
            w.Write("<span id=\"{0}\" class=\"{1}\"><img alt=\"\" src=\"data:image/svg+xml;base64,{2}\"/><br/>", ClientID,
                Rad.Css("Captcha", Skin, CssClass), Convert.ToBase64String(Encoding.UTF8.GetBytes(svg.ToString())));
            if (CaptchaTextBoxLabel != "") w.Write("<label for=\"{0}_txt\">{1}</label> ", ClientID, HttpUtility.HtmlEncode(CaptchaTextBoxLabel));
            w.Write("<input type=\"text\" autocomplete=\"off\" id=\"{0}_txt\" name=\"{1}_code\" maxlength=\"{2}\" class=\"{3}\"/> ", ClientID, UniqueID, CaptchaMaxLength, CaptchaTextBoxCssClass);
            if (!base.IsValid) w.Write("<span style=\"color:{0}\">{1}</span>", System.Drawing.ColorTranslator.ToHtml(ForeColor.IsEmpty ? System.Drawing.Color.Red : ForeColor), Text != "" ? Text : ErrorMessage);
            w.Write("</span>");
        }
    }

    /// <summary>A popup with an iframe on NavigateUrl; opened on load when VisibleOnPageLoad.</summary>
    public class RadWindow : WebControl
    {
        public RadWindow() : base(HtmlTextWriterTag.Div) { }
        public string Skin { get; set; }
        public string NavigateUrl { get => (string)ViewState["url"] ?? ""; set => ViewState["url"] = value; }
        public bool VisibleOnPageLoad { get => (bool)(ViewState["vpl"] ?? false); set => ViewState["vpl"] = value; }
        public bool AutoSize { get; set; }
        /// <summary>
        /// Skin, Modal, Behaviors and VisibleStatusbar are never read in this stub, so they do not
        /// reach the client script. In Telerik they set the window's look, its modality, its
        /// title-bar buttons and its status bar.
        /// </summary>
        public bool Modal { get; set; } = true;
        public string Title { get; set; }
        public string OnClientClose { get; set; }
        public string Behaviors { get; set; }
        public bool VisibleStatusbar { get; set; }
        internal string Script(Control host)
        {
            string url = NavigateUrl == "" ? "" : host.ResolveUrl(NavigateUrl);
            int w = Width.IsEmpty ? 500 : (int)Width.Value, h = Height.IsEmpty ? 300 : (int)Height.Value;
            return "$rad.win(" + Rad.Js(Page != null ? ClientID : ID ?? "") + "," + Rad.Js(url) + "," + w + "," + h + "," + (AutoSize ? "1" : "0") + "," + Rad.Js(Title) + "," +
                   Rad.Js(OnClientClose) + "," + (VisibleOnPageLoad ? "1" : "0") + ");";
        }
        protected override void OnPreRender(EventArgs e) { base.OnPreRender(e); Rad.Startup(this, Script(this)); }
        protected override void Render(HtmlTextWriter w) { }
    }

    public class RadWindowCollection : List<RadWindow> { }

    /// <summary>Renders its windows; RadAlert/RadConfirm queue a dialog for this response.</summary>
    [ParseChildren(true), PersistChildren(false)]
    public class RadWindowManager : WebControl
    {
        readonly List<string> dialogs = new List<string>();
        public string Skin { get; set; }
        /// <summary>
        /// Modal, Behaviors and VisibleStatusbar are stored but never read in this stub, unlike
        /// Telerik, where they become the defaults for the manager's windows.
        /// </summary>
        public bool Modal { get; set; }
        public string Behaviors { get; set; }
        public bool VisibleStatusbar { get; set; }
        [PersistenceMode(PersistenceMode.InnerProperty)]
        public RadWindowCollection Windows { get; } = new RadWindowCollection();

        public void RadAlert(string text, int? width, int? height, string title, string callBackFn) => RadAlert(text, width, height, title, callBackFn, null);
        public void RadAlert(string text, int? width, int? height, string title, string callBackFn, string imgUrl) =>
            dialogs.Add("radalert(" + Rad.Js(text) + "," + Rad.Js(width) + "," + Rad.Js(height) + "," + Rad.Js(title) + "," + Rad.Js(callBackFn) + "," + Img(imgUrl) + ");");
        public void RadConfirm(string text, string callBackFn, int? width, int? height, Control callerObj, string title) => RadConfirm(text, callBackFn, width, height, callerObj, title, null);
        public void RadConfirm(string text, string callBackFn, int? width, int? height, Control callerObj, string title, string imgUrl) =>
            dialogs.Add("radconfirm(" + Rad.Js(text) + "," + Rad.Js(callBackFn) + "," + Rad.Js(width) + "," + Rad.Js(height) + ",null," + Rad.Js(title) + "," + Img(imgUrl) + ");");
        string Img(string u) => u == null ? "null" : Rad.Js(u == "" ? "" : ResolveUrl(u));

        protected override void OnPreRender(EventArgs e)
        {
            base.OnPreRender(e);
            var js = new StringBuilder();
            foreach (var w in Windows) js.Append(w.Script(this));
            foreach (var d in dialogs) js.Append(d);
            Rad.Script(this);
            if (js.Length > 0) Page.ClientScript.RegisterStartupScript(typeof(Rad), UniqueID, js.ToString(), true);
        }
        protected override void Render(HtmlTextWriter w) { }
    }
}

namespace Telerik.Web.UI.Calendar
{
    /// <summary>Imported by Firmenangebot; the date pickers are not used.</summary>
    public class DatePickerPopupDirection { }
}
