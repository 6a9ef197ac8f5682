// Stand-in for Telerik UI for ASP.NET AJAX (not served here): RadMenu, RadContextMenu, RadTreeView,
// RadTabStrip, RadMultiPage and RadPageView, written on System.Web.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Telerik.Web.UI
{
    [ParseChildren(true), PersistChildren(false)]
    public class RadMenuItem
    {
        public RadMenuItem() { }
        public RadMenuItem(string text, string navigateUrl = null) { Text = text; NavigateUrl = navigateUrl ?? ""; }
        public string Text { get; set; } = "";
        public string Value { get; set; } = "";
        public string ToolTip { get; set; } = "";
        public string NavigateUrl { get; set; } = "";
        public string Target { get; set; }
        public string ImageUrl { get; set; }
        public string CssClass { get; set; }
        public bool Visible { get; set; } = true;
        public bool Enabled { get; set; } = true;
        public bool IsSeparator { get; set; }
        [PersistenceMode(PersistenceMode.InnerProperty)]
        public RadMenuItemCollection Items { get; } = new RadMenuItemCollection();
    }
    public class RadMenuItemCollection : List<RadMenuItem> { }
    public class RadMenuEventArgs : EventArgs
    {
        public RadMenuEventArgs(RadMenuItem item) { Item = item; }
        public RadMenuItem Item { get; }
    }
    public delegate void RadMenuEventHandler(object sender, RadMenuEventArgs e);

    /// <summary>Nested lists of links; items without NavigateUrl post back and raise ItemClick.</summary>
    [ParseChildren(true), PersistChildren(false)]
    public class RadMenu : WebControl, IPostBackEventHandler
    {
        public RadMenu() : base(HtmlTextWriterTag.Div) { }
        public string Skin { get; set; }
        public string Flow { get; set; }
        public string OnClientItemClicked { get; set; }
        [PersistenceMode(PersistenceMode.InnerProperty)]
        public RadMenuItemCollection Items { get; } = new RadMenuItemCollection();
        public event RadMenuEventHandler ItemClick;

        protected override void OnPreRender(EventArgs e) { base.OnPreRender(e); Rad.Script(this); }
        protected override void AddAttributesToRender(HtmlTextWriter w)
        {
            CssClass = Rad.Css("Menu", Skin, CssClass + (this is RadContextMenu ? " RadContextMenu" : "") + (Flow == "Vertical" ? " rmVertical" : ""));
            base.AddAttributesToRender(w);
        }
        protected override void RenderContents(HtmlTextWriter w) => RenderItems(w, Items, "", "rmRootGroup");
        void RenderItems(HtmlTextWriter w, RadMenuItemCollection items, string path, string css)
        {
            if (items.Count == 0) return;
            w.Write("<ul class=\"{0}\">", css);
            for (int i = 0; i < items.Count; i++)
            {
                var it = items[i];
                if (!it.Visible) continue;
                string p = path + i;
                w.Write("<li class=\"rmItem{0}\">", it.CssClass == null ? "" : " " + it.CssClass);
                if (it.IsSeparator) { w.Write("<hr/></li>"); continue; }
                string href = it.NavigateUrl != "" ? ResolveUrl(it.NavigateUrl)
                    : it.Enabled && ItemClick != null ? Page.ClientScript.GetPostBackClientHyperlink(this, p) : "#";
                w.Write("<a class=\"rmLink\" href=\"{0}\"", HttpUtility.HtmlAttributeEncode(href));
                if (!string.IsNullOrEmpty(it.ToolTip)) w.Write(" title=\"{0}\"", HttpUtility.HtmlAttributeEncode(it.ToolTip));
                if (!string.IsNullOrEmpty(it.Target)) w.Write(" target=\"{0}\"", HttpUtility.HtmlAttributeEncode(it.Target));
                if (!string.IsNullOrEmpty(OnClientItemClicked)) w.Write(" onclick=\"{0}\"", HttpUtility.HtmlAttributeEncode("$rad.call(" + Rad.Js(OnClientItemClicked) + ",this,{})"));
                w.Write(">");
                if (!string.IsNullOrEmpty(it.ImageUrl)) w.Write("<img alt=\"\" src=\"{0}\"/>", ResolveUrl(it.ImageUrl));
                w.Write("{0}</a>", HttpUtility.HtmlEncode(it.Text));
                RenderItems(w, it.Items, p + ":", "rmGroup");
                w.Write("</li>");
            }
            w.Write("</ul>");
        }
        public void RaisePostBackEvent(string arg)
        {
            RadMenuItem item = null; var items = Items;
            foreach (var s in arg.Split(':'))
            {
                if (!int.TryParse(s, out int i) || i < 0 || i >= items.Count) return;
                item = items[i]; items = item.Items;
            }
            if (item != null) ItemClick?.Invoke(this, new RadMenuEventArgs(item));
        }
    }

    /// <summary>A menu rendered hidden; client show(event) opens it at the mouse.</summary>
    public class RadContextMenu : RadMenu
    {
        protected override void AddAttributesToRender(HtmlTextWriter w)
        {
            Style["display"] = "none"; Style["position"] = "absolute"; Style["z-index"] = "3000";
            base.AddAttributesToRender(w);
        }
        protected override void OnPreRender(EventArgs e)
        {
            base.OnPreRender(e);
            Page.ClientScript.RegisterStartupScript(typeof(Rad), UniqueID, "$rad.ctx(" + Rad.Js(ClientID) + ");", true);
        }
    }

    [ParseChildren(true), PersistChildren(false)]
    public class RadTreeNode
    {
        public RadTreeNode() { }
        public RadTreeNode(string text, string value = null) { Text = text; Value = value ?? text; }
        public string Text { get; set; } = "";
        public string Value { get; set; } = "";
        public string NavigateUrl { get; set; } = "";
        public string ToolTip { get; set; }
        public bool Expanded { get; set; }
        public bool Selected { get; set; }
        public RadTreeNode ParentNode { get; internal set; }
        public object DataItem { get; internal set; }
        [PersistenceMode(PersistenceMode.InnerProperty)]
        public RadTreeNodeCollection Nodes { get; } = new RadTreeNodeCollection();
    }
    public class RadTreeNodeCollection : List<RadTreeNode> { }
    public class RadTreeNodeEventArgs : EventArgs
    {
        public RadTreeNodeEventArgs(RadTreeNode node) { Node = node; }
        public RadTreeNode Node { get; }
    }
    public delegate void RadTreeViewEventHandler(object sender, RadTreeNodeEventArgs e);

    /// <summary>A tree built from flat rows (DataFieldID/DataFieldParentID); a click selects the node and raises NodeClick.</summary>
    [ParseChildren(true), PersistChildren(false)]
    public class RadTreeView : DataBoundControl, IPostBackEventHandler
    {
        public string Skin { get; set; }
        public string DataFieldID { get; set; } = "";
        public string DataFieldParentID { get; set; } = "";
        public string DataTextField { get; set; } = "";
        public string DataValueField { get; set; } = "";
        [PersistenceMode(PersistenceMode.InnerProperty)]
        public RadTreeNodeCollection Nodes { get; } = new RadTreeNodeCollection();
        public event RadTreeViewEventHandler NodeClick, NodeCreated, NodeDataBound;

        IEnumerable<RadTreeNode> All(RadTreeNodeCollection nodes) => nodes.SelectMany(n => new[] { n }.Concat(All(n.Nodes)));
        public IList<RadTreeNode> GetAllNodes() => All(Nodes).ToList();
        public RadTreeNode SelectedNode => All(Nodes).FirstOrDefault(n => n.Selected);
        public void ExpandAllNodes() { foreach (var n in All(Nodes)) n.Expanded = true; }

        protected override void PerformDataBinding(IEnumerable data)
        {
            base.PerformDataBinding(data);
            Nodes.Clear();
            if (data == null) return;
            var byId = new Dictionary<string, RadTreeNode>(); var parents = new List<KeyValuePair<RadTreeNode, string>>();
            foreach (object row in data)
            {
                string id = Convert.ToString(DataBinder.GetPropertyValue(row, DataFieldID));
                var n = new RadTreeNode { DataItem = row, Text = Convert.ToString(DataBinder.GetPropertyValue(row, DataTextField)),
                    Value = DataValueField == "" ? id : Convert.ToString(DataBinder.GetPropertyValue(row, DataValueField)) };
                byId[id] = n;
                parents.Add(new KeyValuePair<RadTreeNode, string>(n, DataFieldParentID == "" ? "" : Convert.ToString(DataBinder.GetPropertyValue(row, DataFieldParentID))));
            }
            foreach (var p in parents)
            {
                if (p.Value != "" && byId.TryGetValue(p.Value, out var parent) && parent != p.Key) { p.Key.ParentNode = parent; parent.Nodes.Add(p.Key); }
                else Nodes.Add(p.Key);
                NodeCreated?.Invoke(this, new RadTreeNodeEventArgs(p.Key));
                NodeDataBound?.Invoke(this, new RadTreeNodeEventArgs(p.Key));
            }
        }

        static object Save(RadTreeNode n) => new object[] { n.Text, n.Value, n.NavigateUrl, n.Expanded, n.Selected, n.Nodes.Select(Save).ToArray() };
        static RadTreeNode LoadNode(object o, RadTreeNode parent)
        {
            var a = (object[])o;
            var n = new RadTreeNode { Text = (string)a[0], Value = (string)a[1], NavigateUrl = (string)a[2], Expanded = (bool)a[3], Selected = (bool)a[4], ParentNode = parent };
            foreach (var c in (object[])a[5]) n.Nodes.Add(LoadNode(c, n));
            return n;
        }
        protected override object SaveViewState() => new Pair(base.SaveViewState(), Nodes.Select(Save).ToArray());
        protected override void LoadViewState(object state)
        {
            var p = (Pair)state; base.LoadViewState(p.First);
            if (p.Second is object[] a) { Nodes.Clear(); foreach (var o in a) Nodes.Add(LoadNode(o, null)); }
        }

        protected override HtmlTextWriterTag TagKey => HtmlTextWriterTag.Div;
        protected override void OnPreRender(EventArgs e) { base.OnPreRender(e); Rad.Script(this); }
        protected override void AddAttributesToRender(HtmlTextWriter w) { CssClass = Rad.Css("TreeView", Skin, CssClass); base.AddAttributesToRender(w); }
        protected override void RenderContents(HtmlTextWriter w) => RenderNodes(w, Nodes, "", true);
        void RenderNodes(HtmlTextWriter w, RadTreeNodeCollection nodes, string path, bool open)
        {
            if (nodes.Count == 0) return;
            w.Write("<ul class=\"rtUL\"{0}>", open ? "" : " style=\"display:none\"");
            for (int i = 0; i < nodes.Count; i++)
            {
                var n = nodes[i]; string p = path + i;
                w.Write("<li class=\"rtLI\">");
                w.Write(n.Nodes.Count > 0 ? "<span class=\"rtToggle\" onclick=\"$rad.toggle(this)\">{0}</span> " : "<span class=\"rtToggle\"></span> ", n.Expanded ? "&#8722;" : "+");
                string href = n.NavigateUrl != "" ? ResolveUrl(n.NavigateUrl) : Page.ClientScript.GetPostBackClientHyperlink(this, p);
                w.Write("<a class=\"rtIn{0}\" href=\"{1}\"", n.Selected ? " rtSelected" : "", HttpUtility.HtmlAttributeEncode(href));
                if (n.ToolTip != null) w.Write(" title=\"{0}\"", HttpUtility.HtmlAttributeEncode(n.ToolTip));
                w.Write(">{0}</a>", HttpUtility.HtmlEncode(n.Text));
                RenderNodes(w, n.Nodes, p + ":", n.Expanded);
                w.Write("</li>");
            }
            w.Write("</ul>");
        }
        public void RaisePostBackEvent(string arg)
        {
            RadTreeNode node = null; var nodes = Nodes;
            foreach (var s in arg.Split(':'))
            {
                if (!int.TryParse(s, out int i) || i < 0 || i >= nodes.Count) return;
                node = nodes[i]; nodes = node.Nodes;
            }
            if (node == null) return;
            foreach (var n in All(Nodes)) n.Selected = false;
            node.Selected = true;
            NodeClick?.Invoke(this, new RadTreeNodeEventArgs(node));
        }
    }

    public class RadTab
    {
        public string Text { get; set; } = "";
        public string Value { get; set; } = "";
        public string NavigateUrl { get; set; } = "";
        public string PageViewID { get; set; }
        public string Target { get; set; }
        public bool Selected { get; set; }
        public bool Visible { get; set; } = true;
        public bool Enabled { get; set; } = true;
    }
    public class RadTabCollection : List<RadTab> { }

    /// <summary>Tabs; a click selects the tab and shows the linked page view (or follows NavigateUrl).</summary>
    [ParseChildren(true), PersistChildren(false)]
    public class RadTabStrip : WebControl, IPostBackDataHandler
    {
        public RadTabStrip() : base(HtmlTextWriterTag.Div) { }
        public string Skin { get; set; }
        public string MultiPageID { get; set; }
        [PersistenceMode(PersistenceMode.InnerProperty)]
        public RadTabCollection Tabs { get; } = new RadTabCollection();
        /// <summary>
        /// When no tab is marked Selected and nothing has been stored, this stub gives 0, so the
        /// first tab counts as selected. Telerik's RadTabStrip reports -1 in that case.
        /// </summary>
        public int SelectedIndex { get => (int)(ViewState["si"] ?? Math.Max(0, Tabs.FindIndex(t => t.Selected))); set => ViewState["si"] = value; }
        public RadTab SelectedTab => SelectedIndex >= 0 && SelectedIndex < Tabs.Count ? Tabs[SelectedIndex] : null;

        internal RadMultiPage MultiPage => string.IsNullOrEmpty(MultiPageID) ? null : NamingContainer.FindControl(MultiPageID) as RadMultiPage;
        protected override void OnPreRender(EventArgs e) { base.OnPreRender(e); Rad.Script(this); Page.RegisterRequiresPostBack(this); }
        protected override void AddAttributesToRender(HtmlTextWriter w) { CssClass = Rad.Css("TabStrip", Skin, CssClass); base.AddAttributesToRender(w); }
        protected override void RenderContents(HtmlTextWriter w)
        {
            var mp = MultiPage;
            w.Write("<input type=\"hidden\" id=\"{0}_si\" name=\"{1}\" value=\"{2}\"/><ul class=\"rtsUL\">", ClientID, UniqueID, SelectedIndex);
            for (int i = 0; i < Tabs.Count; i++)
            {
                var t = Tabs[i];
                if (!t.Visible) continue;
                string href = t.NavigateUrl != "" ? ResolveUrl(t.NavigateUrl) : "#";
                int pv = mp == null ? -1 : t.PageViewID != null ? mp.PageViews.FindIndex(v => v.ID == t.PageViewID) : i;
                string click = t.NavigateUrl != "" || !t.Enabled ? "" : " onclick=\"return $rad.tab(this," + i + "," + HttpUtility.HtmlAttributeEncode(Rad.Js(mp?.ClientID)) + "," + pv + ")\"";
                w.Write("<li class=\"rtsLI{0}\"><a class=\"rtsLink\" href=\"{1}\"{2}{3}>{4}</a></li>", i == SelectedIndex ? " rtsSelected" : "",
                    HttpUtility.HtmlAttributeEncode(href), t.Target != null ? " target=\"" + t.Target + "\"" : "", click, HttpUtility.HtmlEncode(t.Text));
            }
            w.Write("</ul>");
        }
        public bool LoadPostData(string key, NameValueCollection values)
        {
            if (int.TryParse(values[key], out int i) && i != SelectedIndex) { SelectedIndex = i; return true; }
            return false;
        }
        /// <summary>
        /// This stub raises TabClick with plain EventArgs, so the clicked tab is not passed;
        /// handlers must read SelectedTab. Here it fires only when the posted index differs from
        /// the stored one. Telerik's TabClick passes a RadTabStripEventArgs that carries the Tab.
        /// </summary>
        public event EventHandler TabClick;
        public void RaisePostDataChangedEvent() => TabClick?.Invoke(this, EventArgs.Empty);
    }

    /// <summary>Holds page views; only the selected one is shown, all post back.</summary>
    [ParseChildren(false), PersistChildren(true)]
    public class RadMultiPage : WebControl, IPostBackDataHandler
    {
        public RadMultiPage() : base(HtmlTextWriterTag.Div) { }
        public int SelectedIndex { get => (int)(ViewState["si"] ?? 0); set => ViewState["si"] = value; }
        public List<RadPageView> PageViews => Controls.OfType<RadPageView>().ToList();
        protected override void OnPreRender(EventArgs e) { base.OnPreRender(e); Page.RegisterRequiresPostBack(this); }
        protected override void RenderContents(HtmlTextWriter w)
        {
            w.Write("<input type=\"hidden\" id=\"{0}_si\" name=\"{1}\" value=\"{2}\"/>", ClientID, UniqueID, SelectedIndex);
            base.RenderContents(w);
        }
        public bool LoadPostData(string key, NameValueCollection values)
        {
            if (int.TryParse(values[key], out int i)) SelectedIndex = i;
            return false;
        }
        public void RaisePostDataChangedEvent() { }
    }

    public class RadPageView : Panel
    {
        protected override void AddAttributesToRender(HtmlTextWriter w)
        {
            CssClass = ("rmpView " + CssClass).Trim();
            if (Parent is RadMultiPage mp && mp.PageViews.IndexOf(this) != mp.SelectedIndex) Style["display"] = "none";
            base.AddAttributesToRender(w);
        }
    }
}
