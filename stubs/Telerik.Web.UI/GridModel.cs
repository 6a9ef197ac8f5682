// Stand-in for Telerik UI for ASP.NET AJAX (not served here): the RadGrid object model (columns,
// column editors, items, event args) that DraleLia's code and markup use, on System.Web.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Telerik.Web.UI
{
    /// <summary>
    /// Imitates the Telerik RadGrid object model on System.Web. Columns build their data cells, and
    /// a page-level column editor is copied for each edited item, where it writes to and reads from
    /// its own control. Items gather editors, bound template values and data keys for the grid's
    /// edit and command events.
    /// </summary>
    public enum GridEditMode { EditForms, InPlace, PopUp }
    public enum GridCommandItemDisplay { None, Top, Bottom, TopAndBottom }
    public enum GridButtonColumnType { LinkButton, PushButton, ImageButton }
    public enum GridItemType { Header, Item, AlternatingItem, EditItem, EditFormItem, CommandItem, Pager, NoRecordsItem, Footer, SelectedItem }
    public enum GridRebindReason { InitialLoad, ExplicitRebind, PostBackEvent, PostbackViewStateNotPersisted }

    // ---- column editors ------------------------------------------------------------------
    public interface IGridColumnEditor { bool IsInitialized { get; } }

    /// <summary>Editors are declared on the page as settings holders; each edited item gets a copy bound to its edit control.</summary>
    public abstract class GridColumnEditorBase : Control, IGridColumnEditor
    {
        public bool IsInitialized => Edit != null;
        internal WebControl Edit;
        internal abstract WebControl CreateControl(GridEditableColumn c);
        internal virtual void SetValue(object v) { }
        internal abstract object GetValue();
        protected override void Render(HtmlTextWriter w) { }
        internal GridColumnEditorBase CopyFor(GridEditableColumn c, TableCell cell, string id)
        {
            var e = (GridColumnEditorBase)MemberwiseClone();
            e.Edit = e.CreateControl(c); e.Edit.ID = id;
            cell.Controls.Add(e.Edit);
            return e;
        }
    }
    public abstract class GridTextColumnEditor : GridColumnEditorBase
    {
        public virtual string Text { get => ((TextBox)Edit).Text; set => ((TextBox)Edit).Text = value; }
        internal override void SetValue(object v) => Text = v == null || v == DBNull.Value ? "" : Convert.ToString(v);
        internal override object GetValue() => Text;
        public override string ToString() => Text;
    }
    public class GridTextBoxColumnEditor : GridTextColumnEditor
    {
        [PersistenceMode(PersistenceMode.InnerProperty), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public Style TextBoxStyle { get; } = new Style();
        public TextBoxMode TextBoxMode { get; set; }
        public int TextBoxMaxLength { get; set; }
        public TextBox TextBoxControl => (TextBox)Edit;
        internal override WebControl CreateControl(GridEditableColumn c)
        {
            var t = new PlainTextBox { TextMode = TextBoxMode, MaxLength = TextBoxMaxLength };
            t.ApplyStyle(TextBoxStyle);
            if (TextBoxMode == TextBoxMode.MultiLine && t.Height.IsEmpty) t.Rows = 5;
            return t;
        }
    }
    public class GridNumericColumnEditor : GridTextColumnEditor
    {
        [PersistenceMode(PersistenceMode.InnerProperty), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public Style NumericTextBoxStyle { get; } = new Style();
        [PersistenceMode(PersistenceMode.InnerProperty), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public Style NumericTextBox => NumericTextBoxStyle;
        public int DecimalDigits { get; set; } = -1;
        /// <summary>
        /// Edits through a plain TextBox marked with inputmode decimal and never reads
        /// DecimalDigits, unlike Telerik, whose numeric column editor is built on a
        /// RadNumericTextBox.
        /// </summary>
        internal override WebControl CreateControl(GridEditableColumn c)
        {
            var t = new TextBox(); t.ApplyStyle(NumericTextBoxStyle); t.Attributes["inputmode"] = "decimal";
            return t;
        }
        internal override object GetValue() => double.TryParse(Text.Trim(), NumberStyles.Number, CultureInfo.CurrentCulture, out _) ? (object)Text.Trim() : null;
    }
    public class GridDateTimeColumnEditor : GridTextColumnEditor
    {
        /// <summary>
        /// Edits through a plain TextBox that shows a DateTime in the short date pattern, unlike
        /// Telerik, whose date column editor is built on a RadDatePicker.
        /// </summary>
        internal override WebControl CreateControl(GridEditableColumn c) => new TextBox();
        internal override void SetValue(object v) => Text = v is DateTime d ? d.ToString("d") : v == null || v == DBNull.Value ? "" : Convert.ToString(v);
        internal override object GetValue() => Text.Trim() == "" ? null : (object)Text.Trim();
    }
    public abstract class GridBoolColumnEditor : GridColumnEditorBase
    {
        public virtual bool Value { get => ((CheckBox)Edit).Checked; set => ((CheckBox)Edit).Checked = value; }
        internal override void SetValue(object v) => Value = v != null && v != DBNull.Value && Convert.ToBoolean(v);
        internal override object GetValue() => Value;
        public override string ToString() => Value.ToString();
    }
    public class GridCheckBoxColumnEditor : GridBoolColumnEditor
    {
        internal override WebControl CreateControl(GridEditableColumn c) => new CheckBox();
    }
    public abstract class GridDropDownColumnEditor : GridColumnEditorBase
    {
        DropDownList List => (DropDownList)Edit;
        public virtual string SelectedText => List.SelectedItem?.Text ?? "";
        public virtual string SelectedValue { get => List.SelectedValue; set => Select(value); }
        internal void Select(string v) { var li = List.Items.FindByValue(v ?? ""); if (li != null) { List.ClearSelection(); li.Selected = true; } }
        internal override void SetValue(object v) => Select(v == null || v == DBNull.Value ? "" : Convert.ToString(v));
        internal override object GetValue() => SelectedValue;
        public override string ToString() => SelectedText;
    }
    public class GridDropDownListColumnEditor : GridDropDownColumnEditor
    {
        [PersistenceMode(PersistenceMode.InnerProperty), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public Style DropDownStyle { get; } = new Style();
        public DropDownList DropDownListControl => (DropDownList)Edit;
        internal override WebControl CreateControl(GridEditableColumn c)
        {
            var d = new DropDownList(); d.ApplyStyle(DropDownStyle);
            if (c is GridDropDownColumn dc) dc.Fill(d);
            return d;
        }
    }

    // ---- columns ---------------------------------------------------------------------------
    public interface IGridEditableColumn
    {
        bool IsEditable { get; }
        GridColumn Column { get; }
    }

    public abstract class GridColumn
    {
        internal GridTableView Owner;
        public string UniqueName { get => uniqueName ?? DataField ?? GetType().Name; set => uniqueName = value; }
        string uniqueName;
        public virtual string DataField { get; set; }
        public string HeaderText { get; set; } = "";
        public string SortExpression { get => sort ?? DataField; set => sort = value; }
        string sort;
        public bool Visible { get; set; } = true;
        public bool Display { get; set; } = true;
        public bool AllowSorting { get; set; } = true;
        public bool AutoPostBackOnFilter { get; set; }
        [PersistenceMode(PersistenceMode.InnerProperty)] public TableItemStyle HeaderStyle { get; } = new TableItemStyle();
        [PersistenceMode(PersistenceMode.InnerProperty)] public TableItemStyle ItemStyle { get; } = new TableItemStyle();
        public Unit Width { get => ItemStyle.Width; set => ItemStyle.Width = value; }
        public GridTableView OwnerTableView => Owner;
        /// <summary>Builds a data cell (already in the tree); sets its values when dataItem is given (kept by the cells' ViewState).</summary>
        internal virtual void InitializeCell(TableCell cell, GridDataItem item, object dataItem) { }
    }

    public abstract class GridEditableColumn : GridColumn, IGridEditableColumn
    {
        public bool ReadOnly { get; set; }
        public string ColumnEditorID { get; set; }
        public object DefaultInsertValue { get; set; }
        public bool ForceExtractValue { get; set; }
        public virtual bool IsEditable => !ReadOnly;
        public GridColumn Column => this;
        internal abstract GridColumnEditorBase DefaultEditor();
        internal GridColumnEditorBase EditorTemplate()
        {
            if (!string.IsNullOrEmpty(ColumnEditorID) && Owner?.Grid != null)
            {
                Control c = null;
                for (Control nc = Owner.Grid.NamingContainer; c == null && nc != null; nc = nc.NamingContainer) c = nc.FindControl(ColumnEditorID);
                if (c is GridColumnEditorBase ed) return ed;
            }
            return DefaultEditor();
        }
        internal string Format(object v, string format) =>
            v == null || v == DBNull.Value ? "" : string.IsNullOrEmpty(format) ? Convert.ToString(v) : string.Format(format, v);
        internal override void InitializeCell(TableCell cell, GridDataItem item, object dataItem)
        {
            if (dataItem == null) return;
            cell.Text = Encode ? HttpUtility.HtmlEncode(Show(dataItem)) : Show(dataItem);
            if (cell.Text == "") cell.Text = "&nbsp;";
        }
        internal virtual bool Encode => true;
        internal virtual string Show(object dataItem) => Convert.ToString(DataBinder.GetPropertyValue(dataItem, DataField));
    }

    public class GridBoundColumn : GridEditableColumn
    {
        public string DataFormatString { get; set; }
        public bool HtmlEncode { get; set; } = true;
        internal override bool Encode => HtmlEncode;
        public bool ConvertEmptyStringToNull { get; set; } = true;
        internal override GridColumnEditorBase DefaultEditor() => new GridTextBoxColumnEditor();
        internal override string Show(object dataItem) => Format(DataBinder.GetPropertyValue(dataItem, DataField), DataFormatString);
    }
    public class GridNumericColumn : GridBoundColumn
    {
        internal override GridColumnEditorBase DefaultEditor() => new GridNumericColumnEditor();
    }
    public class GridDateTimeColumn : GridBoundColumn
    {
        internal override GridColumnEditorBase DefaultEditor() => new GridDateTimeColumnEditor();
    }
    public class GridCheckBoxColumn : GridEditableColumn
    {
        internal override GridColumnEditorBase DefaultEditor() => new GridCheckBoxColumnEditor();
        internal override void InitializeCell(TableCell cell, GridDataItem item, object dataItem)
        {
            var c = new CheckBox { Enabled = false };
            cell.Controls.Add(c);
            var v = dataItem == null ? null : DataBinder.GetPropertyValue(dataItem, DataField);
            if (dataItem != null) c.Checked = v != null && v != DBNull.Value && Convert.ToBoolean(v);
        }
    }
    /// <summary>Shows the list text for the row's value; edits with a drop-down filled from the list data source.</summary>
    public class GridDropDownColumn : GridEditableColumn
    {
        public string DataSourceID { get; set; }
        public string ListTextField { get; set; }
        public string ListValueField { get; set; }
        public string ListDataMember { get; set; }
        public bool EnableEmptyListItem { get; set; }
        public string EmptyListItemText { get; set; } = "";
        public string EmptyListItemValue { get; set; } = "";
        public string DropDownControlType { get; set; }
        List<ListItem> list;
        internal override GridColumnEditorBase DefaultEditor() => new GridDropDownListColumnEditor();
        internal List<ListItem> ListItems()
        {
            if (list != null) return list;
            list = new List<ListItem>();
            if (EnableEmptyListItem) list.Add(new ListItem(EmptyListItemText, EmptyListItemValue));
            var ds = Owner.Grid.FindDataSource(DataSourceID);
            if (ds == null) return list;
            ds.GetView(ListDataMember ?? "").Select(DataSourceSelectArguments.Empty, data =>
            {
                if (data != null)
                    foreach (var row in data)
                        list.Add(new ListItem(Convert.ToString(DataBinder.GetPropertyValue(row, ListTextField ?? ListValueField)),
                            Convert.ToString(DataBinder.GetPropertyValue(row, ListValueField ?? ListTextField))));
            });
            return list;
        }
        internal void Fill(DropDownList d) { foreach (var li in ListItems()) d.Items.Add(new ListItem(li.Text, li.Value)); }
        internal override string Show(object dataItem)
        {
            string v = Convert.ToString(DataBinder.GetPropertyValue(dataItem, DataField));
            return ListItems().FirstOrDefault(l => l.Value == v)?.Text ?? v;
        }
    }
    /// <summary>Cells from ItemTemplate; edited through EditItemTemplate (two-way Bind values are extracted).</summary>
    public class GridTemplateColumn : GridEditableColumn
    {
        [PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(GridItem))] public ITemplate ItemTemplate { get; set; }
        [PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(GridItem), BindingDirection.TwoWay)] public ITemplate EditItemTemplate { get; set; }
        [PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(GridItem), BindingDirection.TwoWay)] public ITemplate InsertItemTemplate { get; set; }
        public override bool IsEditable => !ReadOnly && EditItemTemplate != null;
        internal override GridColumnEditorBase DefaultEditor() => null;
        internal override void InitializeCell(TableCell cell, GridDataItem item, object dataItem) { ItemTemplate?.InstantiateIn(cell); item.HasTemplates = true; }
    }
    public class GridHyperLinkColumn : GridColumn
    {
        [TypeConverter(typeof(StringArrayConverter))] public string[] DataNavigateUrlFields { get; set; }
        public string DataNavigateUrlFormatString { get; set; } = "{0}";
        public string NavigateUrl { get; set; }
        public string DataTextField { get; set; }
        public string DataTextFormatString { get; set; }
        public string Text { get; set; } = "";
        public string Target { get; set; }
        internal override void InitializeCell(TableCell cell, GridDataItem item, object dataItem)
        {
            var h = new HyperLink { Target = Target ?? "" };
            cell.Controls.Add(h);
            if (dataItem == null) return;
            h.Text = DataTextField == null ? Text : DataBinder.GetPropertyValue(dataItem, DataTextField, string.IsNullOrEmpty(DataTextFormatString) ? "{0}" : DataTextFormatString);
            h.NavigateUrl = DataNavigateUrlFields == null ? NavigateUrl ?? "" :
                string.Format(DataNavigateUrlFormatString, DataNavigateUrlFields.Select(f => DataBinder.GetPropertyValue(dataItem, f.Trim())).ToArray());
        }
    }
    /// <summary>A command button in each row (Delete, Select, custom), optionally with a confirm text.</summary>
    public class GridButtonColumn : GridColumn
    {
        public string CommandName { get; set; } = "";
        public string CommandArgument { get; set; } = "";
        public string Text { get; set; } = "";
        public string ConfirmText { get; set; }
        public string ConfirmDialogType { get; set; }
        public string ConfirmTitle { get; set; }
        public string ImageUrl { get; set; }
        public string DataTextField { get; set; }
        public GridButtonColumnType ButtonType { get; set; }
        /// <summary>
        /// The button text is always the fixed Text, because DataTextField, ConfirmDialogType and
        /// ConfirmTitle are ignored here, unlike Telerik, where DataTextField takes each button's
        /// text from the row's data.
        /// </summary>
        internal override void InitializeCell(TableCell cell, GridDataItem item, object dataItem) =>
            cell.Controls.Add(GridRender.Button(ButtonType, CommandName, Text, ImageUrl, ConfirmText));
    }
    public class GridEditCommandColumn : GridColumn
    {
        public GridButtonColumnType ButtonType { get; set; }
        /// <summary>
        /// These defaults are German, unlike Telerik, whose defaults are Edit, Update, Insert and
        /// Cancel.
        /// </summary>
        public string EditText { get; set; } = "Bearbeiten";
        public string UpdateText { get; set; } = "Speichern";
        public string InsertText { get; set; } = "Einfügen";
        public string CancelText { get; set; } = "Abbrechen";
        public string EditImageUrl { get; set; }
        internal override void InitializeCell(TableCell cell, GridDataItem item, object dataItem) =>
            cell.Controls.Add(GridRender.Button(ButtonType, "Edit", EditText, EditImageUrl, null));
    }
    /// <summary>
    /// Inherits the empty InitializeCell, so its cells stay empty, unlike Telerik, which renders a
    /// row selection checkbox in this column.
    /// </summary>
    public class GridClientSelectColumn : GridColumn { }

    public class GridColumnCollection : List<GridColumn>
    {
        /// <summary>
        /// Gives null when no column matches, so it behaves the same as FindByUniqueNameSafe,
        /// unlike Telerik, where FindByUniqueName throws and only the Safe variant returns null.
        /// </summary>
        public GridColumn FindByUniqueName(string name) => this.FirstOrDefault(c => string.Equals(c.UniqueName, name, StringComparison.OrdinalIgnoreCase));
        public GridColumn FindByUniqueNameSafe(string name) => FindByUniqueName(name);
    }

    // ---- items -----------------------------------------------------------------------------
    public class GridItem : TableRow, INamingContainer, IDataItemContainer
    {
        internal bool HasTemplates;
        int IDataItemContainer.DataItemIndex => ItemIndex;
        int IDataItemContainer.DisplayIndex => ItemIndex;
        internal RadGrid Grid;
        public GridTableView OwnerTableView => Grid?.MasterTableView;
        public GridItemType ItemType { get; internal set; }
        public int ItemIndex { get; internal set; } = -1;
        public object DataItem { get; internal set; }
        public virtual bool IsInEditMode => false;
        public bool Selected { get; set; }
        public bool Edit { get; set; }
        /// <summary>
        /// Always the plain ItemIndex, unlike Telerik, which prefixes the parent items' indexes for
        /// items inside detail tables.
        /// </summary>
        public string ItemIndexHierarchical => ItemIndex.ToString();
        protected override bool OnBubbleEvent(object source, EventArgs args)
        {
            if (args is CommandEventArgs c) { RaiseBubbleEvent(this, new GridCommandEventArgs(this, source, c)); return true; }
            return false;
        }
    }
    public class GridHeaderItem : GridItem { }
    public class GridCommandItem : GridItem { }
    public class GridPagerItem : GridItem { }
    public class GridNoRecordsItem : GridItem { }

    public class GridEditableItem : GridItem
    {
        internal Dictionary<GridColumn, TableCell> CellsByColumn = new Dictionary<GridColumn, TableCell>();
        internal Dictionary<GridColumn, GridColumnEditorBase> Editors = new Dictionary<GridColumn, GridColumnEditorBase>();
        GridEditManager manager;
        public GridEditManager EditManager => manager ?? (manager = new GridEditManager(this));
        public TableCell this[string uniqueName] => CellsByColumn.FirstOrDefault(p => string.Equals(p.Key.UniqueName, uniqueName, StringComparison.OrdinalIgnoreCase)).Value;
        public TableCell this[GridColumn column] => CellsByColumn.TryGetValue(column, out var c) ? c : null;
        public object GetDataKeyValue(string keyName) => ItemIndex >= 0 && ItemIndex < OwnerTableView.DataKeyValues.Count ? OwnerTableView.DataKeyValues[ItemIndex][keyName] : null;
        /// <summary>Puts the edited values (by DataField) into the dictionary.</summary>
        public void ExtractValues(IDictionary values)
        {
            foreach (var p in Editors) values[((GridEditableColumn)p.Key).DataField] = p.Value.GetValue();
            foreach (var t in Templates) foreach (DictionaryEntry e in t.Key.ExtractValues(t.Value)) values[e.Key] = e.Value;
        }
        internal List<KeyValuePair<IBindableTemplate, Control>> Templates = new List<KeyValuePair<IBindableTemplate, Control>>();
    }
    public class GridDataItem : GridEditableItem
    {
        internal bool InEdit;
        public override bool IsInEditMode => InEdit;
        public GridEditFormItem EditFormItem { get; internal set; }
    }
    public class GridEditFormItem : GridEditableItem
    {
        public GridDataItem ParentItem { get; internal set; }
        public override bool IsInEditMode => true;
    }
    public class GridEditFormInsertItem : GridEditFormItem { }
    public class GridDataInsertItem : GridDataItem { }

    public class GridEditManager
    {
        readonly GridEditableItem item;
        internal GridEditManager(GridEditableItem item) { this.item = item; }
        public IGridColumnEditor GetColumnEditor(IGridEditableColumn column) =>
            item.Editors.TryGetValue(column.Column, out var e) ? e : null;
        public IGridColumnEditor GetColumnEditor(string uniqueName) =>
            item.Editors.FirstOrDefault(p => string.Equals(p.Key.UniqueName, uniqueName, StringComparison.OrdinalIgnoreCase)).Value;
    }

    public class GridDataItemCollection : List<GridDataItem> { }
    public class GridItemCollection : List<GridItem> { }
    public class GridDataKeyArray : List<DataKey> { }

    // ---- event args ----------------------------------------------------------------------
    public class GridCommandEventArgs : CommandEventArgs
    {
        public GridCommandEventArgs(GridItem item, object commandSource, CommandEventArgs e) : base(e) { Item = item; CommandSource = commandSource; }
        public GridItem Item { get; }
        public object CommandSource { get; }
        public bool Canceled { get; set; }
    }
    public delegate void GridCommandEventHandler(object sender, GridCommandEventArgs e);
    public class GridNeedDataSourceEventArgs : EventArgs
    {
        public GridNeedDataSourceEventArgs(GridRebindReason reason) { RebindReason = reason; }
        public GridRebindReason RebindReason { get; }
        /// <summary>
        /// Fixed to false in this stub, unlike Telerik, where it is true when the event is raised
        /// for a detail table.
        /// </summary>
        public bool IsFromDetailTable => false;
    }
    public delegate void GridNeedDataSourceEventHandler(object sender, GridNeedDataSourceEventArgs e);
    public class GridItemEventArgs : EventArgs
    {
        public GridItemEventArgs(GridItem item) { Item = item; }
        public GridItem Item { get; }
    }
    public delegate void GridItemEventHandler(object sender, GridItemEventArgs e);
    public abstract class GridDataChangedEventArgs : EventArgs
    {
        protected GridDataChangedEventArgs(GridEditableItem item, int rows, Exception ex) { Item = item; AffectedRows = rows; Exception = ex; }
        public GridEditableItem Item { get; }
        public int AffectedRows { get; }
        public Exception Exception { get; }
        public bool ExceptionHandled { get; set; }
    }
    public class GridInsertedEventArgs : GridDataChangedEventArgs
    {
        public GridInsertedEventArgs(GridEditableItem item, int rows, Exception ex) : base(item, rows, ex) { }
        public bool KeepInInsertMode { get; set; }
    }
    public class GridUpdatedEventArgs : GridDataChangedEventArgs
    {
        public GridUpdatedEventArgs(GridEditableItem item, int rows, Exception ex) : base(item, rows, ex) { }
        public bool KeepInEditMode { get; set; }
    }
    public class GridDeletedEventArgs : GridDataChangedEventArgs
    {
        public GridDeletedEventArgs(GridEditableItem item, int rows, Exception ex) : base(item, rows, ex) { }
    }
    public delegate void GridInsertedEventHandler(object sender, GridInsertedEventArgs e);
    public delegate void GridUpdatedEventHandler(object sender, GridUpdatedEventArgs e);
    public delegate void GridDeletedEventHandler(object sender, GridDeletedEventArgs e);
    public class GridPageChangedEventArgs : GridCommandEventArgs
    {
        public GridPageChangedEventArgs(GridItem item, object src, CommandEventArgs e, int newIndex) : base(item, src, e) { NewPageIndex = newIndex; }
        public int NewPageIndex { get; }
    }
    public delegate void GridPageChangedEventHandler(object sender, GridPageChangedEventArgs e);
    public class GridSortCommandEventArgs : GridCommandEventArgs
    {
        public GridSortCommandEventArgs(GridItem item, object src, CommandEventArgs e, string sortExpression) : base(item, src, e) { SortExpression = sortExpression; }
        public string SortExpression { get; }
    }
    public delegate void GridSortCommandEventHandler(object sender, GridSortCommandEventArgs e);
}
