// Stand-in for Telerik UI for ASP.NET AJAX (not served here): RadGrid and its table view on
// System.Web's CompositeDataBoundControl: binding (DataSourceID or NeedDataSource), paging, sorting,
// selection, edit/insert forms, commands and automatic insert/update/delete through the data source.
// The rows are rebuilt from ViewState on postback, so posted editor values are there before commands.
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
    internal static class GridRender
    {
        internal static WebControl Button(GridButtonColumnType type, string command, string text, string image, string confirm, string arg = "")
        {
            IButtonControl b = type == GridButtonColumnType.PushButton ? new Button() : type == GridButtonColumnType.ImageButton ? new ImageButton { ImageUrl = image ?? "", AlternateText = text } : (IButtonControl)new LinkButton();
            b.CommandName = command; b.Text = text; b.CommandArgument = arg;
            b.CausesValidation = command == "Update" || command == "PerformInsert";
            var w = (WebControl)b;
            string js = string.IsNullOrEmpty(confirm) ? "" : "if(!confirm(" + Rad.Js(confirm) + "))return false;";
            if (b is Button pb) pb.OnClientClick = js; else if (b is LinkButton lb) lb.OnClientClick = js; else ((ImageButton)b).OnClientClick = js;
            return w;
        }
    }

    public class GridSelectingSettings { public bool AllowRowSelect { get; set; } }
    public class GridClientEvents
    {
        public string OnRowClick { get; set; }
        public string OnRowDblClick { get; set; }
        public string OnRowContextMenu { get; set; }
        public string OnRowSelected { get; set; }
        public string OnGridCreated { get; set; }
    }
    public class GridScrollingSettings
    {
        public bool AllowScroll { get; set; }
        public bool UseStaticHeaders { get; set; }
        public Unit ScrollHeight { get; set; }
    }
    public class GridClientSettings
    {
        public bool EnablePostBackOnRowClick { get; set; }
        public bool AllowKeyboardNavigation { get; set; }
        [PersistenceMode(PersistenceMode.InnerProperty), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public GridSelectingSettings Selecting { get; } = new GridSelectingSettings();
        [PersistenceMode(PersistenceMode.InnerProperty), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public GridClientEvents ClientEvents { get; } = new GridClientEvents();
        [PersistenceMode(PersistenceMode.InnerProperty), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public GridScrollingSettings Scrolling { get; } = new GridScrollingSettings();
    }
    public class GridCommandItemSettings
    {
        /// <summary>
        /// The default command texts here are German. Telerik's defaults are the English "Add new
        /// record" and "Refresh".
        /// </summary>
        public string AddNewRecordText { get; set; } = "Neuer Eintrag";
        public string RefreshText { get; set; } = "Aktualisieren";
        public bool ShowAddNewRecordButton { get; set; } = true;
        public bool ShowRefreshButton { get; set; } = true;
    }
    public class GridEditColumnSettings
    {
        public GridButtonColumnType ButtonType { get; set; }
        /// <summary>
        /// These default button texts are German. Telerik's defaults are "Update", "Insert" and
        /// "Cancel".
        /// </summary>
        public string UpdateText { get; set; } = "Speichern";
        public string InsertText { get; set; } = "Einfügen";
        public string CancelText { get; set; } = "Abbrechen";
    }
    public class GridEditFormSettings
    {
        /// <summary>
        /// EditForm below fills this format with the row's value of the first DataKeyNames entry.
        /// Telerik takes the value from the field named in CaptionDataField.
        /// </summary>
        public string CaptionFormatString { get; set; }
        public string InsertCaption { get; set; }
        /// <summary>
        /// EditForm below ignores this setting and always lays out one label and one editor per
        /// table row. Telerik spreads the editors over this many columns.
        /// </summary>
        public int ColumnNumber { get; set; } = 1;
        [PersistenceMode(PersistenceMode.InnerProperty), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public GridEditColumnSettings EditColumn { get; } = new GridEditColumnSettings();
    }
    public class GridValidationSettings
    {
        public bool EnableValidation { get; set; } = true;
        public string ValidationGroup { get; set; } = "";
    }
    public class GridPagerStyle : TableItemStyle
    {
        public string Mode { get; set; }
        public bool AlwaysVisible { get; set; }
        /// <summary>
        /// This stub ignores Mode and Position. CreateChildControls adds a single numeric pager
        /// after the data rows whatever they hold, while Telerik places the pager by Position.
        /// </summary>
        public string Position { get; set; }
    }

    [ParseChildren(true), PersistChildren(false)]
    public class GridTableView
    {
        internal RadGrid Grid;
        bool? autoGen, paging, sorting; int? pageSize;
        public GridTableView() { }
        internal GridTableView(RadGrid g) { Grid = g; }
        [PersistenceMode(PersistenceMode.InnerProperty)]
        public GridColumnCollection Columns { get; } = new GridColumnCollection();
        [TypeConverter(typeof(StringArrayConverter))]
        public string[] DataKeyNames { get; set; } = new string[0];
        [TypeConverter(typeof(StringArrayConverter))]
        public string[] ClientDataKeyNames { get; set; } = new string[0];
        public GridCommandItemDisplay CommandItemDisplay { get; set; }
        public GridEditMode EditMode { get; set; }
        public bool AutoGenerateColumns { get => autoGen ?? Grid.AutoGenerateColumns; set => autoGen = value; }
        public bool AllowPaging { get => paging ?? Grid.AllowPaging; set => paging = value; }
        public int PageSize { get => pageSize ?? Grid.PageSize; set => pageSize = value; }
        public bool AllowSorting { get => sorting ?? Grid.AllowSorting; set => sorting = value; }
        public string DataMember { get; set; }
        public string Name { get; set; }
        /// <summary>
        /// The default text here is German. Telerik's default is "No records to display.".
        /// </summary>
        public string NoMasterRecordsText { get; set; } = "Keine Datensätze vorhanden.";
        public bool ShowHeader { get; set; } = true;
        public string CssClass { get; set; }
        public Unit Width { get; set; }
        [PersistenceMode(PersistenceMode.InnerProperty), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public GridCommandItemSettings CommandItemSettings { get; } = new GridCommandItemSettings();
        [PersistenceMode(PersistenceMode.InnerProperty), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public GridEditFormSettings EditFormSettings { get; } = new GridEditFormSettings();
        public GridDataItemCollection Items { get; } = new GridDataItemCollection();
        public GridDataKeyArray DataKeyValues { get; } = new GridDataKeyArray();
        public RadGrid OwnerGrid => Grid;
        public int CurrentPageIndex { get => Grid.CurrentPageIndex; set => Grid.CurrentPageIndex = value; }
        public int PageCount => Grid.PageCount;
        public bool IsItemInserted { get => Grid.Inserting; set => Grid.Inserting = value; }
        public void Rebind() => Grid.Rebind();
        /// <summary>
        /// When no column matches, this stub gives null. Telerik's GetColumn throws instead and
        /// leaves the null result to GetColumnSafe, so here the two methods behave the same.
        /// </summary>
        public GridColumn GetColumn(string uniqueName) => Grid.AllColumns.FirstOrDefault(c => string.Equals(c.UniqueName, uniqueName, StringComparison.OrdinalIgnoreCase));
        public GridColumn GetColumnSafe(string uniqueName) => GetColumn(uniqueName);
        public GridColumnCollection RenderColumns { get { var c = new GridColumnCollection(); c.AddRange(Grid.AllColumns.Where(x => x.Visible)); return c; } }
        public void InsertItem() { Grid.OpenInsert(); }
        public void ClearEditItems() { Grid.EditIndex = -1; }
    }

    [ParseChildren(true), PersistChildren(false)]
    public class RadGrid : CompositeDataBoundControl, IPostBackEventHandler, IPostBackDataHandler
    {
        readonly List<GridBoundColumn> autoColumns = new List<GridBoundColumn>();
        Table table;
        bool newInsert;
        readonly List<KeyValuePair<TableCell, GridColumn>> columnCells = new List<KeyValuePair<TableCell, GridColumn>>();
        readonly List<TableCell> spanCells = new List<TableCell>();
        public RadGrid() { MasterTableView = new GridTableView(this); }
        public string Skin { get; set; }
        [PersistenceMode(PersistenceMode.InnerProperty)]
        public GridTableView MasterTableView { get; }
        public GridColumnCollection Columns => MasterTableView.Columns;
        public bool AutoGenerateColumns { get; set; } = true;
        public bool AllowPaging { get; set; }
        public int PageSize { get; set; } = 10;
        public bool AllowSorting { get; set; }
        public bool AllowAutomaticInserts { get; set; }
        public bool AllowAutomaticUpdates { get; set; }
        public bool AllowAutomaticDeletes { get; set; }
        public bool AllowMultiRowSelection { get; set; }
        public bool ShowHeader { get => MasterTableView.ShowHeader; set => MasterTableView.ShowHeader = value; }
        public string Culture { get; set; }
        public bool EnableLinqExpressions { get; set; }
        public int GridLines { get; set; }
        [PersistenceMode(PersistenceMode.InnerProperty), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public GridClientSettings ClientSettings { get; } = new GridClientSettings();
        [PersistenceMode(PersistenceMode.InnerProperty), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public GridValidationSettings ValidationSettings { get; } = new GridValidationSettings();
        [PersistenceMode(PersistenceMode.InnerProperty), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public GridPagerStyle PagerStyle { get; } = new GridPagerStyle();
        [PersistenceMode(PersistenceMode.InnerProperty), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public TableItemStyle HeaderStyle { get; } = new TableItemStyle();
        [PersistenceMode(PersistenceMode.InnerProperty), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public TableItemStyle ItemStyle { get; } = new TableItemStyle();
        [PersistenceMode(PersistenceMode.InnerProperty), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public TableItemStyle AlternatingItemStyle { get; } = new TableItemStyle();

        public event GridNeedDataSourceEventHandler NeedDataSource;
        public event GridCommandEventHandler ItemCommand, InsertCommand, UpdateCommand, DeleteCommand, EditCommand, CancelCommand;
        public event GridInsertedEventHandler ItemInserted;
        public event GridUpdatedEventHandler ItemUpdated;
        public event GridDeletedEventHandler ItemDeleted;
        public event GridItemEventHandler ItemDataBound, ItemCreated;
        public event GridPageChangedEventHandler PageIndexChanged;
        public event GridSortCommandEventHandler SortCommand;

        // ---- state kept in ViewState ----
        public int CurrentPageIndex { get => (int)(ViewState["pg"] ?? 0); set => ViewState["pg"] = value; }
        internal int EditIndex { get => (int)(ViewState["ed"] ?? -1); set => ViewState["ed"] = value; }
        internal bool Inserting { get => (bool)(ViewState["ins"] ?? false); set => ViewState["ins"] = value; }
        internal int RowCount { get => (int)(ViewState["rc"] ?? 0); set => ViewState["rc"] = value; }
        public int PageCount => AllowPagingNow ? Math.Max(1, (RowCount + MasterTableView.PageSize - 1) / MasterTableView.PageSize) : 1;
        string SortExpression { get => (string)ViewState["se"] ?? ""; set => ViewState["se"] = value; }
        bool SortDesc { get => (bool)(ViewState["sd"] ?? false); set => ViewState["sd"] = value; }
        readonly List<int> Selected = new List<int>();
        bool AllowPagingNow => MasterTableView.AllowPaging && MasterTableView.PageSize > 0;

        public GridDataItemCollection Items => MasterTableView.Items;
        public GridItemCollection EditItems { get { var c = new GridItemCollection(); c.AddRange(Items.Where(i => i.InEdit)); return c; } }
        public GridDataItemCollection SelectedItems { get { EnsureChildControls(); var c = new GridDataItemCollection(); c.AddRange(Items.Where(i => i.Selected)); return c; } }
        public object SelectedValue
        {
            get
            {
                var s = Selected.FirstOrDefault(i => i < MasterTableView.DataKeyValues.Count);
                return Selected.Count == 0 || MasterTableView.DataKeyNames.Length == 0 || s >= MasterTableView.DataKeyValues.Count ? null : MasterTableView.DataKeyValues[s][MasterTableView.DataKeyNames[0]];
            }
        }

        internal IEnumerable<GridColumn> AllColumns
        {
            get { foreach (var c in Columns.Concat(autoColumns)) { c.Owner = MasterTableView; yield return c; } }
        }
        IEnumerable<GridEditableColumn> EditColumns => AllColumns.OfType<GridEditableColumn>().Where(c => c.IsEditable);

        internal void OpenInsert() { Inserting = newInsert = true; EditIndex = -1; Rebind(); }
        public void Rebind() { RequiresDataBinding = true; DataBind(); newInsert = false; }
        internal IDataSource FindDataSource(string id)
        {
            if (string.IsNullOrEmpty(id)) return null;
            for (Control nc = NamingContainer; nc != null; nc = nc.NamingContainer) if (nc.FindControl(id) is IDataSource d) return d;
            return null;
        }

        protected override void PerformSelect()
        {
            // On every postback this stub passes ExplicitRebind. Telerik also reports
            // PostBackEvent when a rebind comes from a postback event.
            NeedDataSource?.Invoke(this, new GridNeedDataSourceEventArgs(Page != null && !Page.IsPostBack ? GridRebindReason.InitialLoad : GridRebindReason.ExplicitRebind));
            base.PerformSelect();
        }
        protected override void OnPreRender(EventArgs e)
        {
            if (RequiresDataBinding && !IsBoundUsingDataSourceID && NeedDataSource != null) DataBind();
            base.OnPreRender(e);
            Rad.Script(this);
            if (Page != null) Page.RegisterRequiresPostBack(this);
        }

        // ---- building the rows ----
        protected override int CreateChildControls(IEnumerable data, bool binding)
        {
            var tv = MasterTableView;
            Items.Clear();
            if (binding) tv.DataKeyValues.Clear();
            List<object> rows = null;
            if (binding)
            {
                rows = data?.Cast<object>().ToList() ?? new List<object>();
                if (tv.AutoGenerateColumns) MakeAutoColumns(rows);
                RowCount = rows.Count;
                if (SortExpression != "")
                {
                    Func<object, object> key = r => { var v = DataBinder.GetPropertyValue(r, SortExpression); return v == DBNull.Value ? null : v; };
                    rows = (SortDesc ? rows.OrderByDescending(key, Comparer<object>.Default) : rows.OrderBy(key, Comparer<object>.Default)).ToList();
                }
                if (CurrentPageIndex >= PageCount) CurrentPageIndex = PageCount - 1;
                if (AllowPagingNow) rows = rows.Skip(CurrentPageIndex * tv.PageSize).Take(tv.PageSize).ToList();
                if (Selected.Any(i => i >= rows.Count)) Selected.RemoveAll(i => i >= rows.Count);
                if (EditIndex >= rows.Count) EditIndex = -1;
            }
            int count = binding ? rows.Count : (int)(ViewState["n"] ?? 0);
            var cols = AllColumns.ToList();
            columnCells.Clear(); spanCells.Clear();
            table = new Table { CellSpacing = 0, CssClass = ("rgMasterTable " + tv.CssClass).Trim(), Width = tv.Width };
            Controls.Add(table);
            bool top = tv.CommandItemDisplay == GridCommandItemDisplay.Top || tv.CommandItemDisplay == GridCommandItemDisplay.TopAndBottom;
            if (top) CommandRow();
            if (tv.ShowHeader) HeaderRow(cols);
            if (Inserting) EditForm(new GridEditFormInsertItem(), null, null);
            for (int i = 0; i < count; i++)
            {
                var item = new GridDataItem { Grid = this, ItemIndex = i, ItemType = i % 2 == 0 ? GridItemType.Item : GridItemType.AlternatingItem, InEdit = i == EditIndex };
                object row = binding ? rows[i] : null;
                item.DataItem = row;
                item.Selected = Selected.Contains(i);
                item.ApplyStyle(i % 2 == 0 ? ItemStyle : AlternatingItemStyle);
                if (item.Selected) item.CssClass = (item.CssClass + " rgSelectedRow").Trim();
                item.Attributes["data-index"] = i.ToString();
                table.Rows.Add(item);
                ItemCreated?.Invoke(this, new GridItemEventArgs(item));
                bool inPlace = item.InEdit && tv.EditMode == GridEditMode.InPlace;
                foreach (var c in cols)
                {
                    var cell = new TableCell(); cell.ApplyStyle(c.ItemStyle);
                    item.Cells.Add(cell); item.CellsByColumn[c] = cell; columnCells.Add(new KeyValuePair<TableCell, GridColumn>(cell, c));
                    if (inPlace && c is GridEditableColumn ec && ec.IsEditable) AddEditor(item, ec, cell, row, cols.IndexOf(c));
                    else if (inPlace && c is GridEditCommandColumn ecc) EditButtons(cell, false);
                    else c.InitializeCell(cell, item, row);
                }
                Items.Add(item);
                if (binding)
                {
                    var keys = new OrderedDictionary(StringComparer.OrdinalIgnoreCase);
                    foreach (var k in tv.DataKeyNames) keys[k] = DataBinder.GetPropertyValue(row, k);
                    tv.DataKeyValues.Add(new DataKey(keys, tv.DataKeyNames));
                    if (item.HasTemplates) item.DataBind();
                }
                if (item.InEdit && !inPlace) item.EditFormItem = (GridEditFormItem)EditForm(new GridEditFormItem { ParentItem = item, ItemIndex = i }, item, row);
                if (binding) ItemDataBound?.Invoke(this, new GridItemEventArgs(item));
            }
            if (count == 0 && !Inserting)
            {
                var r = new GridNoRecordsItem { Grid = this, ItemType = GridItemType.NoRecordsItem };
                table.Rows.Add(r);
                var nc = new TableCell { Text = HttpUtility.HtmlEncode(tv.NoMasterRecordsText) };
                r.Cells.Add(nc); spanCells.Add(nc);
            }
            if (AllowPagingNow && (PageCount > 1 || PagerStyle.AlwaysVisible)) PagerRow();
            if (tv.CommandItemDisplay == GridCommandItemDisplay.Bottom || tv.CommandItemDisplay == GridCommandItemDisplay.TopAndBottom) CommandRow();
            if (binding)
            {
                ViewState["n"] = count;
                ViewState["keys"] = tv.DataKeyValues.Select(k => tv.DataKeyNames.Select(n => k[n]).ToArray()).ToArray();
            }
            else if (ViewState["keys"] is object[][] saved && tv.DataKeyValues.Count == 0)
                foreach (var v in saved)
                {
                    var keys = new OrderedDictionary(StringComparer.OrdinalIgnoreCase);
                    for (int k = 0; k < tv.DataKeyNames.Length && k < v.Length; k++) keys[tv.DataKeyNames[k]] = v[k];
                    tv.DataKeyValues.Add(new DataKey(keys, tv.DataKeyNames));
                }
            return count;
        }

        void MakeAutoColumns(List<object> rows)
        {
            autoColumns.Clear();
            PropertyDescriptorCollection props = null;
            if (rows.Count > 0) props = TypeDescriptor.GetProperties(rows[0]);
            else if (DataSource is System.Data.DataTable dt) props = ((ITypedList)dt.DefaultView).GetItemProperties(null);
            else if (DataSource is System.Data.DataView dv) props = ((ITypedList)dv).GetItemProperties(null);
            if (props == null) return;
            foreach (PropertyDescriptor p in props)
                if (!Columns.OfType<GridEditableColumn>().Any(c => c.DataField == p.Name))
                    autoColumns.Add(new GridBoundColumn { DataField = p.Name, HeaderText = p.Name, ReadOnly = p.IsReadOnly && !(rows.FirstOrDefault() is System.Data.DataRowView) });
            ViewState["auto"] = autoColumns.Select(c => c.DataField).ToArray();
        }
        protected override object SaveViewState() { ViewState["sel"] = string.Join(",", Selected); return base.SaveViewState(); }
        protected override void LoadViewState(object state)
        {
            base.LoadViewState(state);
            Selected.Clear();
            Selected.AddRange(((string)ViewState["sel"] ?? "").Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries).Select(int.Parse));
            if (ViewState["auto"] is string[] a) { autoColumns.Clear(); autoColumns.AddRange(a.Select(f => new GridBoundColumn { DataField = f, HeaderText = f })); }
        }

        GridItem Row<T>(T item, GridItemType type) where T : GridItem
        {
            item.Grid = this; item.ItemType = type;
            table.Rows.Add(item);
            var cell = new TableCell();
            item.Cells.Add(cell); spanCells.Add(cell);
            ItemCreated?.Invoke(this, new GridItemEventArgs(item));
            return item;
        }
        void CommandRow()
        {
            var s = MasterTableView.CommandItemSettings;
            var r = Row(new GridCommandItem { CssClass = "rgCommandRow" }, GridItemType.CommandItem);
            if (s.ShowAddNewRecordButton) r.Cells[0].Controls.Add(GridRender.Button(GridButtonColumnType.LinkButton, "InitInsert", s.AddNewRecordText, null, null));
            if (s.ShowAddNewRecordButton && s.ShowRefreshButton) r.Cells[0].Controls.Add(new LiteralControl(" "));
            if (s.ShowRefreshButton) r.Cells[0].Controls.Add(GridRender.Button(GridButtonColumnType.LinkButton, "RebindGrid", s.RefreshText, null, null));
        }
        void HeaderRow(List<GridColumn> cols)
        {
            var h = new GridHeaderItem { Grid = this, ItemType = GridItemType.Header };
            table.Rows.Add(h);
            foreach (var c in cols)
            {
                var th = new TableHeaderCell(); th.ApplyStyle(HeaderStyle); th.ApplyStyle(c.HeaderStyle);
                h.Cells.Add(th); columnCells.Add(new KeyValuePair<TableCell, GridColumn>(th, c));
                if (MasterTableView.AllowSorting && c.AllowSorting && !string.IsNullOrEmpty(c.SortExpression) && c is GridEditableColumn)
                    th.Controls.Add(GridRender.Button(GridButtonColumnType.LinkButton, "Sort", c.HeaderText == "" ? c.SortExpression : c.HeaderText, null, null, c.SortExpression));
                else th.Text = c.HeaderText == "" ? "&nbsp;" : HttpUtility.HtmlEncode(c.HeaderText);
            }
            ItemCreated?.Invoke(this, new GridItemEventArgs(h));
        }
        void PagerRow()
        {
            var r = Row(new GridPagerItem { CssClass = "rgPager" }, GridItemType.Pager);
            var cell = r.Cells[0]; cell.ApplyStyle(PagerStyle);
            int n = PageCount, cur = CurrentPageIndex;
            if (cur > 0) cell.Controls.Add(GridRender.Button(GridButtonColumnType.LinkButton, "Page", "«", null, null, "Prev"));
            for (int p = 0; p < n; p++)
            {
                cell.Controls.Add(new LiteralControl(" "));
                if (p == cur) cell.Controls.Add(new LiteralControl("<b>" + (p + 1) + "</b>"));
                else cell.Controls.Add(GridRender.Button(GridButtonColumnType.LinkButton, "Page", (p + 1).ToString(), null, null, (p + 1).ToString()));
            }
            if (cur < n - 1) { cell.Controls.Add(new LiteralControl(" ")); cell.Controls.Add(GridRender.Button(GridButtonColumnType.LinkButton, "Page", "»", null, null, "Next")); }
        }
        GridEditableItem EditForm(GridEditFormItem form, GridDataItem parent, object row)
        {
            var tv = MasterTableView; bool insert = form is GridEditFormInsertItem;
            Row(form, GridItemType.EditFormItem);
            form.CssClass = "rgEditForm";
            var t = new Table { CssClass = "rgEditTable" };
            form.Cells[0].Controls.Add(t);
            string cap = insert ? tv.EditFormSettings.InsertCaption : tv.EditFormSettings.CaptionFormatString;
            if (!string.IsNullOrEmpty(cap))
            {
                var cr = new TableRow(); t.Rows.Add(cr);
                cr.Cells.Add(new TableCell { ColumnSpan = 2, Text = HttpUtility.HtmlEncode(insert || row == null || tv.DataKeyNames.Length == 0 ? cap : string.Format(cap, DataBinder.GetPropertyValue(row, tv.DataKeyNames[0]))) });
            }
            int idx = 0;
            foreach (var c in EditColumns)
            {
                var tr = new TableRow(); t.Rows.Add(tr);
                tr.Cells.Add(new TableCell { Text = HttpUtility.HtmlEncode(c.HeaderText == "" ? c.DataField : c.HeaderText) + ":" });
                var cell = new TableCell(); tr.Cells.Add(cell);
                form.CellsByColumn[c] = cell;
                AddEditor(form, c, cell, row, idx++);
                if (insert && newInsert && c.DefaultInsertValue != null && form.Editors.TryGetValue(c, out var ed)) ed.SetValue(c.DefaultInsertValue);
            }
            var br = new TableRow(); t.Rows.Add(br);
            var bc = new TableCell { ColumnSpan = 2 }; br.Cells.Add(bc);
            EditButtons(bc, insert);
            if (row != null && form.Templates.Count > 0) form.DataBind();
            return form;
        }
        void EditButtons(TableCell cell, bool insert)
        {
            var s = MasterTableView.EditFormSettings.EditColumn;
            var ok = GridRender.Button(s.ButtonType, insert ? "PerformInsert" : "Update", insert ? s.InsertText : s.UpdateText, null, null);
            ((IButtonControl)ok).CausesValidation = ValidationSettings.EnableValidation;
            ((IButtonControl)ok).ValidationGroup = ValidationSettings.ValidationGroup;
            cell.Controls.Add(ok); cell.Controls.Add(new LiteralControl(" "));
            cell.Controls.Add(GridRender.Button(s.ButtonType, "Cancel", s.CancelText, null, null));
        }
        void AddEditor(GridEditableItem item, GridEditableColumn c, TableCell cell, object row, int i)
        {
            if (c is GridTemplateColumn tc)
            {
                var tpl = item is GridEditFormInsertItem && tc.InsertItemTemplate != null ? tc.InsertItemTemplate : tc.EditItemTemplate;
                tpl.InstantiateIn(cell);
                if (tpl is IBindableTemplate b) item.Templates.Add(new KeyValuePair<IBindableTemplate, Control>(b, cell));
                item.HasTemplates = true;
                return;
            }
            var tplEd = c.EditorTemplate();
            var ed = tplEd.CopyFor(c, cell, "ed" + i);
            item.Editors[c] = ed;
            if (row != null) ed.SetValue(DataBinder.GetPropertyValue(row, c.DataField));
        }

        // ---- commands ----
        protected override bool OnBubbleEvent(object source, EventArgs args)
        {
            if (!(args is GridCommandEventArgs e)) return false;
            OnCommand(e);
            return true;
        }
        void OnCommand(GridCommandEventArgs e)
        {
            ItemCommand?.Invoke(this, e);
            if (e.Canceled) return;
            var item = e.Item as GridEditableItem;
            int index = item is GridEditFormItem f && f.ParentItem != null ? f.ParentItem.ItemIndex : e.Item.ItemIndex;
            switch (e.CommandName)
            {
                case "Edit":
                    EditCommand?.Invoke(this, e);
                    if (e.Canceled) return;
                    EditIndex = index; Inserting = false; break;
                case "Cancel":
                    CancelCommand?.Invoke(this, e);
                    if (e.Canceled) return;
                    EditIndex = -1; Inserting = false; break;
                case "InitInsert": OpenInsert(); return;
                case "PerformInsert":
                    InsertCommand?.Invoke(this, e);
                    if (e.Canceled) return;
                    if (AllowAutomaticInserts && IsBoundUsingDataSourceID)
                    {
                        var v = new OrderedDictionary(); item.ExtractValues(v);
                        GetData().Insert(v, (n, ex) => { var a = new GridInsertedEventArgs(item, n, ex); ItemInserted?.Invoke(this, a); if (ex != null && !a.ExceptionHandled) return false; if (a.KeepInInsertMode) return true; Inserting = false; return true; });
                    }
                    else Inserting = false;
                    break;
                case "Update":
                    UpdateCommand?.Invoke(this, e);
                    if (e.Canceled) return;
                    if (AllowAutomaticUpdates && IsBoundUsingDataSourceID)
                    {
                        var v = new OrderedDictionary(); item.ExtractValues(v);
                        GetData().Update(Keys(index), v, new OrderedDictionary(), (n, ex) => { var a = new GridUpdatedEventArgs(item, n, ex); ItemUpdated?.Invoke(this, a); if (ex != null && !a.ExceptionHandled) return false; if (!a.KeepInEditMode) EditIndex = -1; return true; });
                    }
                    else EditIndex = -1;
                    break;
                case "Delete":
                    DeleteCommand?.Invoke(this, e);
                    if (e.Canceled) return;
                    if (AllowAutomaticDeletes && IsBoundUsingDataSourceID)
                        GetData().Delete(Keys(index), new OrderedDictionary(), (n, ex) => { var a = new GridDeletedEventArgs(item, n, ex); ItemDeleted?.Invoke(this, a); return ex == null || a.ExceptionHandled; });
                    if (EditIndex == index) EditIndex = -1;
                    break;
                case "Page":
                    string arg = (string)e.CommandArgument;
                    int p = arg == "Next" ? CurrentPageIndex + 1 : arg == "Prev" ? CurrentPageIndex - 1 : arg == "First" ? 0 : arg == "Last" ? PageCount - 1 : int.Parse(arg) - 1;
                    p = Math.Max(0, Math.Min(PageCount - 1, p));
                    var pa = new GridPageChangedEventArgs(e.Item, e.CommandSource, e, p);
                    PageIndexChanged?.Invoke(this, pa);
                    if (pa.Canceled) return;
                    CurrentPageIndex = p; EditIndex = -1; Selected.Clear(); break;
                case "Sort":
                    string se = (string)e.CommandArgument;
                    var sa = new GridSortCommandEventArgs(e.Item, e.CommandSource, e, se);
                    SortCommand?.Invoke(this, sa);
                    if (sa.Canceled) return;
                    if (SortExpression == se) { if (SortDesc) SortExpression = ""; SortDesc = !SortDesc; } else { SortExpression = se; SortDesc = false; }
                    Selected.Clear();
                    break;
                case "Select": case "RowClick":
                    if (!AllowMultiRowSelection) Selected.Clear();
                    if (index >= 0 && !Selected.Contains(index)) Selected.Add(index);
                    foreach (var i in Items) i.Selected = Selected.Contains(i.ItemIndex);
                    return;
                case "Deselect": Selected.Remove(index); foreach (var i in Items) i.Selected = Selected.Contains(i.ItemIndex); return;
                case "RebindGrid": break;
                default: return;
            }
            Rebind();
        }
        IDictionary Keys(int index)
        {
            var d = new OrderedDictionary();
            var tv = MasterTableView;
            if (index >= 0 && index < tv.DataKeyValues.Count) foreach (var k in tv.DataKeyNames) d[k] = tv.DataKeyValues[index][k];
            return d;
        }
        public void RaisePostBackEvent(string arg)
        {
            if (arg == null || !arg.StartsWith("RowClick$") || !int.TryParse(arg.Substring(9), out int i)) return;
            EnsureChildControls();
            var item = Items.FirstOrDefault(x => x.ItemIndex == i);
            if (item != null) OnCommand(new GridCommandEventArgs(item, this, new CommandEventArgs("RowClick", i.ToString())));
        }
        public bool LoadPostData(string key, NameValueCollection values)
        {
            string v = values[key];
            if (v == null || !ClientSettings.Selecting.AllowRowSelect) return false;
            Selected.Clear();
            Selected.AddRange(v.Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries).Select(int.Parse));
            foreach (var i in Items) i.Selected = Selected.Contains(i.ItemIndex);
            return false;
        }
        public void RaisePostDataChangedEvent() { }

        // ---- rendering ----
        protected override HtmlTextWriterTag TagKey => HtmlTextWriterTag.Div;
        protected override void AddAttributesToRender(HtmlTextWriter w) { CssClass = Rad.Css("Grid", Skin, CssClass); base.AddAttributesToRender(w); }
        protected override void RenderContents(HtmlTextWriter w)
        {
            var cs = ClientSettings; var ev = cs.ClientEvents;
            bool sel = cs.Selecting.AllowRowSelect;
            string pb = cs.EnablePostBackOnRowClick && IsEnabled ? UniqueID : null;
            if (sel || pb != null || ev.OnRowClick != null || ev.OnRowContextMenu != null || ev.OnRowDblClick != null || ev.OnRowSelected != null)
            {
                string a = "," + Rad.Js(ClientID) + "," + Rad.Js(UniqueID) + ",";
                foreach (var i in Items)
                {
                    i.CssClass = ((i.CssClass ?? "").Replace("rgSelectedRow", "").Trim() + (i.Selected ? " rgSelectedRow" : "")).Trim();
                    i.Attributes["onclick"] = "$rad.row(this,event" + a + Rad.Js(ev.OnRowClick) + "," + (pb != null ? "1" : "0") + "," + (sel ? "1" : "0") + "," + (AllowMultiRowSelection ? "1" : "0") + "," + Rad.Js(ev.OnRowSelected) + ")";
                    if (ev.OnRowContextMenu != null) i.Attributes["oncontextmenu"] = "return $rad.row(this,event" + a + Rad.Js(ev.OnRowContextMenu) + ",0,0,0,null)";
                    if (ev.OnRowDblClick != null) i.Attributes["ondblclick"] = "$rad.row(this,event" + a + Rad.Js(ev.OnRowDblClick) + ",0,0,0,null)";
                }
                if (pb != null) Page.ClientScript.GetPostBackEventReference(this, "");
            }
            foreach (var p in columnCells) { p.Key.Visible = p.Value.Visible; if (!p.Value.Display) p.Key.Style["display"] = "none"; }
            int span = Math.Max(1, AllColumns.Count(c => c.Visible));
            foreach (var c in spanCells) c.ColumnSpan = span;
            base.RenderContents(w);
            w.Write("<input type=\"hidden\" id=\"{0}_sel\" name=\"{1}\" value=\"{2}\"/>", ClientID, UniqueID, string.Join(",", Selected));
            Page.ClientScript.RegisterStartupScript(typeof(Rad), UniqueID, "$rad.grid(" + Rad.Js(ClientID) + "," + Rad.Js(ev.OnGridCreated) + ");", true);
        }
    }
}
