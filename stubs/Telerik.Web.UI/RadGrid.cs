// Stand-in for Telerik UI for ASP.NET AJAX (not served here): RadGrid and its table view, on
// System.Web's CompositeDataBoundControl.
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
        internal static Control Button(GridButtonColumnType type, string command, string text, string image, string confirm, bool enabled)
        {
            IButtonControl b = type == GridButtonColumnType.PushButton ? new Button() : type == GridButtonColumnType.ImageButton ? new ImageButton { ImageUrl = image ?? "", AlternateText = text } : (IButtonControl)new LinkButton();
            b.CommandName = command; b.Text = text; b.CausesValidation = command != "Cancel" && command != "Delete" && command != "Edit" && command != "InitInsert";
            var w = (WebControl)b; w.Enabled = enabled;
            if (!string.IsNullOrEmpty(confirm)) w.Attributes["onclick"] = "if(!confirm(" + Rad.Js(confirm) + "))return false;";
            return w;
        }
    }

    [ParseChildren(true), PersistChildren(false)]
    public class GridTableView
    {
        internal RadGrid Grid;
        public GridTableView() { }
        internal GridTableView(RadGrid g) { Grid = g; }
        [PersistenceMode(PersistenceMode.InnerProperty)]
        public GridColumnCollection Columns { get; } = new GridColumnCollection();
        public string[] DataKeyNames { get; set; } = new string[0];
        public GridCommandItemDisplay CommandItemDisplay { get; set; }
        public GridEditMode EditMode { get; set; }
        public bool? AutoGenerateColumns { get; set; }
        public bool? AllowPaging { get; set; }
        public int? PageSize { get; set; }
        public bool? AllowSorting { get; set; }
        public string DataMember { get; set; }
        public string NoMasterRecordsText { get; set; } = "Keine Datensätze vorhanden.";
        public string Width { get; set; }
        public string CssClass { get; set; }
        public GridDataItemCollection Items { get; } = new GridDataItemCollection();
        public GridDataKeyArray DataKeyValues { get; } = new GridDataKeyArray();
        public RadGrid OwnerGrid => Grid;
        public void Rebind() => Grid.Rebind();
        public GridColumn GetColumn(string uniqueName) => Columns.FindByUniqueName(uniqueName);
    }

    [ParseChildren(true), PersistChildren(false)]
    public class RadGrid : CompositeDataBoundControl
    {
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
        public object SelectedValue => null;
        public GridDataItemCollection Items => MasterTableView.Items;

        public event GridNeedDataSourceEventHandler NeedDataSource;
        public event GridCommandEventHandler ItemCommand, InsertCommand, UpdateCommand, DeleteCommand, EditCommand, CancelCommand;
        public event GridInsertedEventHandler ItemInserted;
        public event GridUpdatedEventHandler ItemUpdated;
        public event GridDeletedEventHandler ItemDeleted;
        public event GridItemEventHandler ItemDataBound, ItemCreated;
        public event GridPageChangedEventHandler PageIndexChanged;
        public event GridSortCommandEventHandler SortCommand;

        public void Rebind() { RequiresDataBinding = true; EnsureDataBound(); }
        internal IDataSource FindDataSource(string id)
        {
            if (string.IsNullOrEmpty(id)) return null;
            for (Control nc = NamingContainer; nc != null; nc = nc.NamingContainer) if (nc.FindControl(id) is IDataSource d) return d;
            return null;
        }
        protected override int CreateChildControls(IEnumerable dataSource, bool dataBinding) => 0;
    }
}
