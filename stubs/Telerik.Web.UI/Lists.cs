// Stand-in for Telerik UI for ASP.NET AJAX (not served here): RadComboBox and RadListBox on
// DataBoundControl, with items kept in ViewState and the selection rules DraleLia relies on.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Collections.Specialized;
using System.Drawing;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Telerik.Web.UI
{
    /// <summary>
    /// Imitates RadComboBox and RadListBox as data-bound controls that keep their items in
    /// ViewState and select the item whose value matches the posted value. A selection set before
    /// its item exists is held back until PerformDataBinding can apply it. A combo box that allows
    /// custom text renders a text input with a datalist instead of a select.
    /// </summary>
    public class ControlItem
    {
        public string Text { get; set; } = "";
        public string Value { get; set; } = "";
        public bool Selected { get; set; }
        public bool Enabled { get; set; } = true;
        public string ToolTip { get; set; }
        public Color ForeColor { get; set; }
        public object DataItem { get; internal set; }
        public override string ToString() => Text;
    }
    public class RadComboBoxItem : ControlItem
    {
        public RadComboBoxItem() { }
        public RadComboBoxItem(string text, string value = null) { Text = text; Value = value ?? text; }
    }
    public class RadListBoxItem : ControlItem
    {
        public RadListBoxItem() { }
        public RadListBoxItem(string text, string value = null) { Text = text; Value = value ?? text; }
    }
    public class RadComboBoxItemCollection : List<RadComboBoxItem> { }
    public class RadListBoxItemCollection : List<RadListBoxItem> { }

    public class RadComboBoxSelectedIndexChangedEventArgs : EventArgs
    {
        public RadComboBoxSelectedIndexChangedEventArgs(string text, string oldText, string value, string oldValue)
        { Text = text; OldText = oldText; Value = value; OldValue = oldValue; }
        public string Text { get; } public string OldText { get; } public string Value { get; } public string OldValue { get; }
    }
    public delegate void RadComboBoxSelectedIndexChangedEventHandler(object sender, RadComboBoxSelectedIndexChangedEventArgs e);
    public class RadListBoxItemEventArgs : EventArgs
    {
        public RadListBoxItemEventArgs(RadListBoxItem item) { Item = item; }
        public RadListBoxItem Item { get; }
    }
    public delegate void RadListBoxItemEventHandler(object sender, RadListBoxItemEventArgs e);

    /// <summary>Common list behaviour: items in ViewState, pending selection applied after binding.</summary>
    [ParseChildren(true), PersistChildren(false)]
    public abstract class RadListControl<TItem, TColl> : DataBoundControl, IPostBackDataHandler
        where TItem : ControlItem, new() where TColl : List<TItem>, new()
    {
        int? pendingIndex; string pendingValue;
        protected string oldText, oldValue;
        public string Skin { get; set; }
        public string DataTextField { get; set; } = "";
        public string DataValueField { get; set; } = "";
        public bool AppendDataBoundItems { get; set; }
        public bool AutoPostBack { get; set; }
        public string OnClientSelectedIndexChanged { get; set; }
        [PersistenceMode(PersistenceMode.InnerProperty)]
        public TColl Items { get; } = new TColl();

        protected virtual int FirstSelected => Items.FindIndex(i => i.Selected);
        public virtual int SelectedIndex
        {
            get => FirstSelected;
            set
            {
                pendingValue = null;
                if (value >= Items.Count) { pendingIndex = value; return; }
                pendingIndex = null;
                for (int i = 0; i < Items.Count; i++) Items[i].Selected = i == value;
            }
        }
        public TItem SelectedItem => SelectedIndex >= 0 && SelectedIndex < Items.Count ? Items[SelectedIndex] : null;
        public virtual string SelectedValue
        {
            get => SelectedItem?.Value ?? "";
            set
            {
                int i = Items.FindIndex(x => x.Value == value);
                if (i < 0) { pendingIndex = null; pendingValue = value; return; }
                SelectedIndex = i;
            }
        }
        public TItem FindItemByValue(string value) => Items.FirstOrDefault(x => x.Value == value);
        public TItem FindItemByText(string text) => Items.FirstOrDefault(x => x.Text == text);

        protected virtual void OnItemDataBound(TItem item) { }
        protected virtual bool KeepSelection => false;
        // A rebind that RequiresDataBinding asks for (e.g. a ControlParameter changed at LoadComplete) keeps the selected value.
        bool rebinding;
        protected override void EnsureDataBound() { rebinding = true; try { base.EnsureDataBound(); } finally { rebinding = false; } }

        protected override void PerformDataBinding(IEnumerable data)
        {
            base.PerformDataBinding(data);
            string keep = (KeepSelection || rebinding) && FirstSelected >= 0 ? SelectedValue : null;
            if (!AppendDataBoundItems) Items.Clear();
            foreach (var i in Items) i.Selected = false;
            if (data != null)
                foreach (object row in data)
                {
                    var item = new TItem { DataItem = row };
                    item.Text = Field(row, DataTextField);
                    item.Value = DataValueField == "" ? item.Text : Field(row, DataValueField);
                    if (DataTextField == "" && DataValueField != "") item.Text = item.Value;
                    Items.Add(item);
                    OnItemDataBound(item);
                }
            if (keep != null && pendingIndex == null && pendingValue == null) pendingValue = keep;
            if (pendingValue != null) { int i = Items.FindIndex(x => x.Value == pendingValue); if (i >= 0) SelectedIndex = i; }
            else if (pendingIndex != null && pendingIndex < Items.Count) SelectedIndex = pendingIndex.Value;
            pendingIndex = null; pendingValue = null;
        }
        static string Field(object row, string f) =>
            f == "" ? row?.ToString() ?? "" : Convert.ToString(DataBinder.GetPropertyValue(row, f));

        protected override object SaveViewState() =>
            new Pair(base.SaveViewState(), Items.Select(i => new object[] { i.Text, i.Value, i.Selected, i.Enabled, i.ForeColor.IsEmpty ? (object)null : i.ForeColor.ToArgb(), i.ToolTip }).ToArray());
        protected override void LoadViewState(object state)
        {
            var p = (Pair)state;
            base.LoadViewState(p.First);
            if (!(p.Second is object[][] a)) return;
            Items.Clear();
            foreach (var x in a)
                Items.Add(new TItem { Text = (string)x[0], Value = (string)x[1], Selected = (bool)x[2], Enabled = (bool)x[3],
                    ForeColor = x[4] == null ? Color.Empty : Color.FromArgb((int)x[4]), ToolTip = (string)x[5] });
        }

        public virtual bool LoadPostData(string postDataKey, NameValueCollection values)
        {
            if (!IsEnabled) return false;
            string v = values[postDataKey];
            oldText = SelectedItem?.Text; oldValue = SelectedValue;
            int i = Items.FindIndex(x => x.Value == v);
            if (i < 0 || i == SelectedIndex) return false;
            SelectedIndex = i;
            return true;
        }
        public abstract void RaisePostDataChangedEvent();

        /// <summary>
        /// Renders a native select element with option tags, unlike Telerik, whose list controls
        /// render their own markup together with a client-side object.
        /// </summary>
        protected override HtmlTextWriterTag TagKey => HtmlTextWriterTag.Select;
        protected override void AddAttributesToRender(HtmlTextWriter w)
        {
            if (TagKey == HtmlTextWriterTag.Select) w.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID);
            if (TagKey == HtmlTextWriterTag.Select && (AutoPostBack || !string.IsNullOrEmpty(OnClientSelectedIndexChanged)))
                w.AddAttribute("onchange", (string.IsNullOrEmpty(OnClientSelectedIndexChanged) ? "" : "$rad.call(" + Rad.Js(OnClientSelectedIndexChanged) + ",this,{});") +
                    (AutoPostBack ? "setTimeout(function(){" + Page.ClientScript.GetPostBackEventReference(this, "") + "},0)" : ""));
            base.AddAttributesToRender(w);
        }
        protected override void RenderContents(HtmlTextWriter w)
        {
            int sel = SelectedIndex;
            for (int i = 0; i < Items.Count; i++)
            {
                var it = Items[i];
                w.AddAttribute(HtmlTextWriterAttribute.Value, it.Value);
                if (i == sel) w.AddAttribute(HtmlTextWriterAttribute.Selected, "selected");
                if (!it.Enabled) w.AddAttribute(HtmlTextWriterAttribute.Disabled, "disabled");
                if (!it.ForeColor.IsEmpty) w.AddStyleAttribute(HtmlTextWriterStyle.Color, ColorTranslator.ToHtml(it.ForeColor));
                if (it.ToolTip != null) w.AddAttribute(HtmlTextWriterAttribute.Title, it.ToolTip);
                w.RenderBeginTag(HtmlTextWriterTag.Option);
                w.WriteEncodedText(it.Text);
                w.RenderEndTag();
            }
        }
        protected override void OnPreRender(EventArgs e) { base.OnPreRender(e); if (Page != null && IsEnabled) Page.RegisterRequiresPostBack(this); }
    }

    /// <summary>A drop-down: with nothing selected it reports the first item; rebinding keeps the selection.</summary>
    [ValidationProperty("Text"), ControlValueProperty("SelectedValue")]
    public class RadComboBox : RadListControl<RadComboBoxItem, RadComboBoxItemCollection>
    {
        string custom;
        public bool AllowCustomText { get; set; }
        public bool MarkFirstMatch { get; set; }
        /// <summary>
        /// Nothing rendered here uses EmptyMessage or MarkFirstMatch, so no placeholder text
        /// appears, unlike Telerik, which shows EmptyMessage while the box is empty.
        /// </summary>
        public string EmptyMessage { get; set; }
        public event RadComboBoxSelectedIndexChangedEventHandler SelectedIndexChanged;
        protected override bool KeepSelection => true;
        public override int SelectedIndex
        {
            get { int i = base.FirstSelected; return i >= 0 || (custom != null && AllowCustomText) ? i : Items.Count > 0 ? 0 : -1; }
            set { custom = null; base.SelectedIndex = value; }
        }
        public string Text
        {
            get => custom ?? SelectedItem?.Text ?? "";
            set
            {
                int i = Items.FindIndex(x => x.Text == value);
                if (i >= 0) SelectedIndex = i;
                else { foreach (var x in Items) x.Selected = false; custom = value; }
            }
        }
        protected override object SaveViewState() => new Pair(base.SaveViewState(), custom);
        protected override void LoadViewState(object state) { var p = (Pair)state; base.LoadViewState(p.First); custom = (string)p.Second; }
        public override bool LoadPostData(string key, NameValueCollection values)
        {
            if (!AllowCustomText) { custom = null; return base.LoadPostData(key, values); }
            if (!IsEnabled || values[key] == null) return false;
            string old = Text, v = values[key];
            oldText = old; oldValue = SelectedValue;
            Text = v;
            return old != v;
        }
        public override void RaisePostDataChangedEvent() =>
            SelectedIndexChanged?.Invoke(this, new RadComboBoxSelectedIndexChangedEventArgs(Text, oldText, SelectedValue, oldValue));
        protected override HtmlTextWriterTag TagKey => AllowCustomText ? HtmlTextWriterTag.Span : HtmlTextWriterTag.Select;
        protected override void AddAttributesToRender(HtmlTextWriter w)
        {
            CssClass = Rad.Css("ComboBox", Skin, CssClass);
            base.AddAttributesToRender(w);
        }
        protected override void RenderContents(HtmlTextWriter w)
        {
            if (!AllowCustomText) { base.RenderContents(w); return; }
            w.Write("<input type=\"text\" id=\"{0}_Input\" name=\"{1}\" value=\"{2}\" list=\"{0}_List\"{3}{4}/><datalist id=\"{0}_List\">", ClientID, UniqueID,
                HttpUtility.HtmlAttributeEncode(Text), IsEnabled ? "" : " disabled=\"disabled\"",
                AutoPostBack ? " onchange=\"" + HttpUtility.HtmlAttributeEncode(Page.ClientScript.GetPostBackEventReference(this, "")) + "\"" : "");
            foreach (var it in Items) w.Write("<option value=\"{0}\"></option>", HttpUtility.HtmlAttributeEncode(it.Text));
            w.Write("</datalist>");
        }
    }

    /// <summary>A list; DataBind clears the selection and raises ItemDataBound per item.</summary>
    [ControlValueProperty("SelectedValue")]
    public class RadListBox : RadListControl<RadListBoxItem, RadListBoxItemCollection>
    {
        /// <summary>
        /// Only one item can be selected, because the SelectedIndex setter clears every other item,
        /// unlike Telerik's RadListBox, which allows several selected items through SelectionMode.
        /// </summary>
        public event EventHandler SelectedIndexChanged;
        public event RadListBoxItemEventHandler ItemDataBound;
        protected override void OnItemDataBound(RadListBoxItem item) => ItemDataBound?.Invoke(this, new RadListBoxItemEventArgs(item));
        public override void RaisePostDataChangedEvent() => SelectedIndexChanged?.Invoke(this, EventArgs.Empty);
        protected override void AddAttributesToRender(HtmlTextWriter w)
        {
            CssClass = Rad.Css("ListBox", Skin, CssClass);
            w.AddAttribute(HtmlTextWriterAttribute.Size, Math.Max(2, Items.Count).ToString());
            base.AddAttributesToRender(w);
        }
    }
}
