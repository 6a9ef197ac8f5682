/*
 * Shows a table of uploaded attachments below the uploader UI, one AttachmentItem row per file,
 * held as child controls of the nested AttachmentTable. When an upload is handled, OnFileUploaded
 * checks the file with the uploader provider, wraps it in an item, adds it to the table and raises
 * AttachmentAdded; AddCustomAttachment does the same for files from CustomProvider.
 * UpdateItemCount saves the row count in view state under "!ItemCount", and on the next request
 * CreateChildControls recreates that many items, named Item0, Item1 and so on so posted state maps
 * back to them. Styles and options are kept in view state and decide how AttachmentTable renders
 * the header row and each visible item.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Drawing.Design;
using System.Collections.Generic;
using System.Reflection;
using System.Web.UI.Design;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Security.Permissions;
using System.Security.Principal;

namespace RTE
{
    /// <summary>
    /// Attachment list control whose items are child controls of _table; its events report item
    /// creation, binding, adding, check changes, hiding and button clicks.
    /// </summary>
    [Designer(typeof(RTE.Design.UploadAttachmentsDesigner))]
    [DefaultEvent("AttachmentAdded")]
    [Themeable(true)]
    internal class UploadAttachments : UploadFileBase
    {
        /// <summary>
        /// Set by the constructor and repeated in the DefaultValue on InsertText, so the designer
        /// treats it as the default.
        /// </summary>
        private const string DefaultInsertText = "Upload multiple files";
        /// <summary>
        /// Raw HTML written at the start of the header row, before any template, action or remove
        /// header cells; design-mode rendering writes it too.
        /// </summary>
        private const string DefaultTableHeaderTemplate = "<td nowrap='nowrap'></td><td>Files</td>";

        #region Internal Controls

        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public WebControl GetItemsTable()
        {
            // Child controls are built first so the returned table already holds the items rebuilt
            // from view state.
            EnsureChildControls();
            return _table;
        }

        /// <summary>
        /// EnsureChildControls runs before the collection is returned, so it sees the rebuilt
        /// items; GetUploadedFileCount and Render iterate it.
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public AttachmentItemCollection Items { get { EnsureChildControls(); return _items; } }

        /// <summary>
        /// Holds every AttachmentItem as a direct child control, hidden ones included; positions in
        /// its Controls are the indexes used by the delete methods and the indexer.
        /// </summary>
        internal AttachmentTable _table;
        private AttachmentItemCollection _items;

        #endregion Internal Controls

        public UploadAttachments()
        {
            InsertText = DefaultInsertText;

            // The table is created and added in the constructor, not in CreateChildControls, so it
            // exists early and TableStyle can be set from markup before child controls are built.
            _table = new AttachmentTable(this);
            Controls.Add(_table);

            // Every access through Items calls EnsureChildControls before handing this collection
            // out.
            _items = new AttachmentItemCollection(this);
        }

        /// <summary>
        /// Overrides the base setting so that, with nothing stored in view state, multiple-file
        /// upload is on.
        /// </summary>
        [DefaultValue(true)]
        public override bool MultipleFilesUpload
        {
            get { object x = ViewState["MultipleFilesUpload"]; return (x == null) ? true : (bool)x; }
            set { ViewState["MultipleFilesUpload"] = value; }
        }

        /// <summary>
        /// Counts only visible items, so rows hidden but still in the table are skipped; three rows
        /// with one hidden gives 2.
        /// </summary>
        protected override int GetUploadedFileCount()
        {
            int n = 0; 
            foreach (AttachmentItem x in Items) {
                if (x.Visible) n++;
            }
            return n;
        }

        
        /// <summary>
        /// Re-declared only to carry a DefaultValue matching the text set by the constructor; the
        /// value is still stored by the base property.
        /// </summary>
        [DefaultValue(DefaultInsertText)]
        public override string InsertText {
            get { return base.InsertText; }
            set { base.InsertText = value; }
        }


        #region Styles

        /// <summary>
        /// These styles are created lazily by their properties and stay null when untouched, so
        /// SaveViewState stores nothing for them and the header renderer can fall back to the
        /// default class.
        /// </summary>
        protected internal TableItemStyle _headerRowStyle;
        protected internal Style _itemCheckStyle;
        protected internal TableItemStyle _itemCellStyle;

        /// <summary>
        /// Returns the table's ControlStyle, which AttachmentTable.CreateControlStyle makes a
        /// TableStyle backed by the table's own view state.
        /// </summary>
        [NotifyParentProperty(true)]
        [PersistenceMode(PersistenceMode.InnerProperty)]
        [Category("Styles")]
        [DefaultValue(null)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public TableStyle TableStyle { get { return (TableStyle)_table.ControlStyle; } }

        [DefaultValue(null)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        [PersistenceMode(PersistenceMode.InnerProperty)]
        [Category("Styles")]
        [NotifyParentProperty(true)]
        public Style ItemCheckStyle {
            get {
                // Created on first access; if view state is already being tracked, the new style
                // starts tracking too so later changes to it are saved.
                if (_itemCheckStyle == null) {
                    _itemCheckStyle = new Style();
                    if (IsTrackingViewState) ((IStateManager)_itemCheckStyle).TrackViewState();
                }
                return _itemCheckStyle;
            }
        }

        [DefaultValue(null)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        [PersistenceMode(PersistenceMode.InnerProperty)]
        [Category("Styles")]
        [NotifyParentProperty(true)]
        public TableItemStyle ItemCellStyle {
            get {
                // Same lazy creation and tracking as ItemCheckStyle.
                if (_itemCellStyle == null) {
                    _itemCellStyle = new TableItemStyle();
                    if (IsTrackingViewState) ((IStateManager)_itemCellStyle).TrackViewState();
                }
                return _itemCellStyle;
            }
        }

        [NotifyParentProperty(true)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        [PersistenceMode(PersistenceMode.InnerProperty)]
        [Category("Styles")]
        [DefaultValue(null)]
        public TableItemStyle HeaderRowStyle {
            get {
                // Same lazy pattern; AttachmentTable reads the field directly, so rendering never
                // creates a header style that was not set.
                if (_headerRowStyle == null) {
                    _headerRowStyle = new TableItemStyle();
                    if (IsTrackingViewState) ((IStateManager)_headerRowStyle).TrackViewState();
                }
                return _headerRowStyle;
            }
        }

        #endregion Styles


        #region View State

        protected override void LoadViewState(object savedState)
        {
            // The array layout must match SaveViewState: slot 0 is the base state, slots 1 to 3
            // the check, cell and header styles; a null slot means that style was never created
            // and is left alone.
            object[] p = (object[])savedState;
            base.LoadViewState(p[0]);
            // Going through the properties creates the style in this request if needed before its
            // saved state is loaded into it.
            if (p[1] != null) ((IStateManager)ItemCheckStyle).LoadViewState(p[1]);
            if (p[2] != null) ((IStateManager)ItemCellStyle).LoadViewState(p[2]);
            if (p[3] != null) ((IStateManager)HeaderRowStyle).LoadViewState(p[3]);
        }

        protected override object SaveViewState()
        {
            // Four slots are returned even when every style is null, so LoadViewState can index
            // them without length checks.
            object[] p = new object[4];
            p[0] = base.SaveViewState();
            if (_itemCheckStyle != null) p[1] = ((IStateManager)_itemCheckStyle).SaveViewState();
            if (_itemCellStyle != null) p[2] = ((IStateManager)_itemCellStyle).SaveViewState();
            if (_headerRowStyle != null) p[3] = ((IStateManager)_headerRowStyle).SaveViewState();
            return p;
        }

       protected override void TrackViewState()
        {
            // Styles created later start tracking in their own getters, so only the ones that
            // already exist are switched on here.
            base.TrackViewState();
            if (_itemCheckStyle != null) ((IStateManager)_itemCheckStyle).TrackViewState();
            if (_itemCellStyle != null) ((IStateManager)_itemCellStyle).TrackViewState();
            if (_headerRowStyle != null) ((IStateManager)_headerRowStyle).TrackViewState();
        }

        #endregion View state

        #region Public Properties

        /// <summary>
        /// Held only in a field, not view state, so it lasts one request; CreateAttachmentItem
        /// applies it to every new item, including rows rebuilt on postback.
        /// </summary>
        private ITemplate _itemTemplate;
        [PersistenceMode(PersistenceMode.InnerProperty)]
        [TemplateContainer(typeof(AttachmentItem))]
        [Browsable(false)]
        [DefaultValue(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [TemplateInstance(TemplateInstance.Multiple)]
        public ITemplate ItemTemplate {
            get {
                return _itemTemplate;
            }
            set {
                _itemTemplate = value;
            }
        }

        [DefaultValue(AttachmentItemTemplatePosition.AnotherCell)]
        public AttachmentItemTemplatePosition ItemTemplatePosition {
            get { 
                // Stored as an int and cast back; a missing entry means AnotherCell, which is also
                // the position that makes RenderContents add a template header cell.
                object x = ViewState["ITP"];
                if (x == null) return AttachmentItemTemplatePosition.AnotherCell;
                return (AttachmentItemTemplatePosition)(int)x;
            }
            set { ViewState["ITP"] = (int)value; }
        }



        [DefaultValue(DefaultTableHeaderTemplate)]
        public string TableHeaderTemplate {
            get { object x = ViewState["TableHeaderTemplate"]; return (x == null) ? DefaultTableHeaderTemplate : (string)x; }
            set { ViewState["TableHeaderTemplate"] = value; }
        }

        // default empty
        [DefaultValue("")]
        public string TemplateHeaderText {
            get { object x = ViewState["TemplateHeaderText"]; return (x == null) ? "" : (string)x; }
            set { ViewState["TemplateHeaderText"] = value; }
        }

        // default empty
        [DefaultValue("")]
        public string RemoveHeaderText {
            get { object x = ViewState["RemoveHeaderText"]; return (x == null) ? "" : (string)x;  }
            set { ViewState["RemoveHeaderText"] = value; }
        }

        // default empty
        [DefaultValue("")]
        public string ActionHeaderText {
            get { object x = ViewState["ActionHeaderText"]; return (x == null) ? "" : (string)x; }
            set { ViewState["ActionHeaderText"] = value; }
        }

        /// <summary>
        /// When false, RenderContents writes no header row and Render shows the table only if some
        /// item is visible.
        /// </summary>
        [DefaultValue(true)]
        public bool ShowTableHeader {
            get { object x = ViewState["ShowTableHeader"]; return (x == null) ? true : (bool)x; }
            set { ViewState["ShowTableHeader"] = value; }
        }

        /// <summary>
        /// Read by Render: when true, the table is written only if at least one item is visible.
        /// </summary>
        [DefaultValue(true)]
        public bool HideNoItemTable {
            get { object x = ViewState["HideNoItemTable"]; return (x == null) ? true : (bool)x; }
            set { ViewState["HideNoItemTable"] = value; }
        }

        [DefaultValue(true)]
        public bool ShowFileIcons {
            get { object x = ViewState["ShowFileIcons"]; return (x == null) ? true : (bool)x; }
            set { ViewState["ShowFileIcons"] = value; }
        }

        // default true
        [DefaultValue(true)]
        public bool ShowCheckBoxes {
            get { object x = ViewState["ShowCheckBoxes"]; return (x == null) ? true : (bool)x; }
            set { ViewState["ShowCheckBoxes"] = value; }
        }

        // default true
        [DefaultValue(true)]
        public bool ShowRemoveButtons {
            get { object x = ViewState["ShowRemoveButtons"]; return (x == null) ? true : (bool)x; }
            set { ViewState["ShowRemoveButtons"] = value; }
        }

        [DefaultValue("Remove")]
        public string RemoveButtonText {
            get { object x = ViewState["RemoveButtonText"]; return (x == null) ? "Remove" : (string)x; }
            set { ViewState["RemoveButtonText"] = value; }
        }

        /// <summary>
        /// Unlike ItemTemplatePosition, this enum is boxed directly into view state and unboxed on
        /// read.
        /// </summary>
        [DefaultValue(AttachmentItemBehavior.AutoRemove)]
        public AttachmentItemBehavior RemoveButtonBehavior {
            get { object x = ViewState["RemoveButtonBehavior"]; return (x == null) ? AttachmentItemBehavior.AutoRemove : (AttachmentItemBehavior)x; }
            set { ViewState["RemoveButtonBehavior"] = value; }
        }

        // default false
        [DefaultValue(false)]
        public bool ShowActionButtons {
            get { object x = ViewState["ShowActionButtons"]; return x != null && (bool)x; }
            set { ViewState["ShowActionButtons"] = value; }
        }

        [DefaultValue("Action")]
        public string ActionButtonText {
            get { object x = ViewState["ActionButtonText"]; return (x == null) ? "Action" : (string)x; }
            set { ViewState["ActionButtonText"] = value; }
        }

        // default None
        [DefaultValue(AttachmentItemBehavior.None)]
        public AttachmentItemBehavior ActionButtonBehavior {
            get { object x = ViewState["ActionButtonBehavior"]; return (x == null) ? AttachmentItemBehavior.None : (AttachmentItemBehavior)x; }
            set { ViewState["ActionButtonBehavior"] = value; }
        }
        

        /// <summary>
        /// Written verbatim as the table's style attribute in
        /// AttachmentTable.AddAttributesToRender.
        /// </summary>
        [DefaultValue("background-color:#ededed;margin-top:10px;margin-top:10px;font:normal 11px verdana;")]
        [Category("Appearance")]
        public string AttachmentTableStyle {
            get { object x = ViewState["AttachmentTableStyle"]; return (x == null) ? "background-color:#ededed;margin-top:10px;margin-top:10px;font:normal 11px verdana;" : (string)x; }
            set { ViewState["AttachmentTableStyle"] = value; }
        }

        /// <summary>
        /// Written verbatim as the style attribute of the header row and of every visible item row.
        /// </summary>
        [DefaultValue("background-color:#ffffff;")]
        [Category("Appearance")]
        public string AttachmentTRStyle {
            get { object x = ViewState["AttachmentTRStyle"]; return (x == null) ? "background-color:#ffffff;" : (string)x; }
            set { ViewState["AttachmentTRStyle"] = value; }
        }

        #endregion Public Properties


        #region RenderDesignMode()

        /// <summary>
        /// Draws a static preview: the built-in insert button and progress panel, then a bordered
        /// table with the header template and three sample checked rows.
        /// </summary>
        protected override void RenderDesignMode(HtmlTextWriter writer)
        {
            writer.Write("<br />");

            // The built-in button is drawn only when InsertButtonID is null or empty; the progress
            // panel follows the same rule with ProgressCtrlID.
            if (Util.IsNullOrEmpty(this.InsertButtonID)) {
                InsertButton.RenderControl(writer);
            }

            if (Util.IsNullOrEmpty(this.ProgressCtrlID)) {
                ProgressPanel.RenderControl(writer);
            }

            TableStyle.AddAttributesToRender(writer);
            writer.AddStyleAttribute("border-collapse", "collapse");
            writer.AddAttribute(HtmlTextWriterAttribute.Border, "1");
            writer.RenderBeginTag(HtmlTextWriterTag.Table);

            // render table header
            writer.Write(this.TableHeaderTemplate);
            
            // render body
            for (int i = 0; i < 3; i++) {

                // <tr>
                writer.RenderBeginTag(HtmlTextWriterTag.Tr);

                // check box
                writer.RenderBeginTag(HtmlTextWriterTag.Td);
                   this.ItemCheckStyle.AddAttributesToRender(writer);
                   writer.AddAttribute(HtmlTextWriterAttribute.Type, "checkbox");
                   writer.AddAttribute(HtmlTextWriterAttribute.Checked, "checked");
                   writer.RenderBeginTag(HtmlTextWriterTag.Input);
                   writer.RenderEndTag();
                writer.RenderEndTag();
                
                // file name
                writer.RenderBeginTag(HtmlTextWriterTag.Td);
                    // ItemLabelStyle is inherited and styles the span around the formatted sample
                    // text.
                    ItemLabelStyle.AddAttributesToRender(writer);
                    writer.RenderBeginTag(HtmlTextWriterTag.Span);
                    string tpl = this.ItemTextTemplate;
                    // ItemTextTemplate gets {0} a file name, {1} DirtyText, {2} a size string and
                    // {3} a new Guid; sizes are (i + 3) * 12345, so 37035, 49380 and 61725 bytes
                    // for the three rows.
                    string s = string.Format(tpl, "File" + (i + 1) + ".rar", this.DirtyText, Util.GetSizeString((i + 3) * 12345), Guid.NewGuid().ToString());
                    writer.Write(s);
                    writer.RenderEndTag();
                writer.RenderEndTag();

                writer.RenderEndTag(); // </tr>
            }

            writer.RenderEndTag(); // </table>

        }

        #endregion RenderDesignMode()






        #region Render

        protected override void Render(HtmlTextWriter writer)
        {
            // Base output comes first and the attachment table after it; in design mode only the
            // base output is written.
            base.Render(writer);

            if (IsDesignMode) return;

            if (_table.Visible) {
                // With empty tables allowed and a header to show, the table is written even when
                // no item is visible.
                if (!HideNoItemTable && ShowTableHeader) {
                    _table.RenderControl(writer);
                    return;
                }

                // Otherwise the table is written at the first visible item and the loop returns,
                // so it is rendered once or not at all.
                foreach (AttachmentItem x in Items) {
                    if (x.Visible) {
                        _table.RenderControl(writer);
                        return;
                    }
                }
            }
        }
        
        #endregion Render

        
        public event AttachmentItemEventHandler AttachmentCheckChanged;

        /// <summary>
        /// These internal relays let other types in the assembly raise the protected check-changed
        /// and data-bound events.
        /// </summary>
        internal void FireAttachmentCheckChanged(AttachmentItemEventArgs args) {
            OnAttachmentCheckChanged(args);
        }
        internal void FireAttachmentDataBound(AttachmentItemEventArgs args) {
            OnAttachmentDataBound(args);
        }

        protected virtual void OnAttachmentCheckChanged(AttachmentItemEventArgs args) {
            if (AttachmentCheckChanged != null) {
                AttachmentCheckChanged(this, args);
            }
        }


        public event AttachmentItemEventHandler AttachmentHided;
        /// <summary>
        /// Protected internal, so other types in the assembly can raise it directly without a relay
        /// method.
        /// </summary>
        protected internal virtual void OnAttachmentHided(AttachmentItemEventArgs args) {
            if (AttachmentHided != null) {
                AttachmentHided(this, args);
            }
        }

        public event AttachmentItemEventHandler AttachmentActionClicked;
        protected internal virtual void OnAttachmentActionClicked(AttachmentItemEventArgs args) {
            if (AttachmentActionClicked != null) {
                AttachmentActionClicked(this, args);
            }
        }

        public event AttachmentItemEventHandler AttachmentRemoveClicked;
        protected internal virtual void OnAttachmentRemoveClicked(AttachmentItemEventArgs args) {
            if (AttachmentRemoveClicked != null) {
                AttachmentRemoveClicked(this, args);
            }
        }


        public event AttachmentItemEventHandler AttachmentCreated;
        protected virtual void OnAttachmentCreated(AttachmentItemEventArgs args) {
            if (AttachmentCreated != null) {
                AttachmentCreated(this, args);
            }
        }

        public event AttachmentItemEventHandler AttachmentDataBound;        
        protected virtual void OnAttachmentDataBound(AttachmentItemEventArgs args) {
            if (AttachmentDataBound != null) {
                AttachmentDataBound(this, args);
            }
        }

        public event AttachmentItemEventHandler AttachmentAdded;
        protected virtual void OnAttachmentAdded(AttachmentItemEventArgs args) {
            if (AttachmentAdded != null) {
                AttachmentAdded(this, args);
            }
        }

        /// <summary>
        /// Turns a finished upload into a table row: the base handler runs, the file is checked,
        /// wrapped in an item, counted, announced through AttachmentAdded, and data-bound only if
        /// it still exists afterwards.
        /// </summary>
        protected override void OnFileUploaded(UploaderEventArgs args)
        {
            // Saved rows are rebuilt before the new one is added, so it is appended after them and
            // UpdateItemCount counts them all.
            EnsureChildControls();

            base.OnFileUploaded(args);

            string filename;
            int filesize;
            bool isCustomFile;

            // must ensure file still exists!! - it can be removed on control add and etc
            bool exists = GetUploaderProvider().GetInfo(args.FileGuid, out filename, out filesize, out isCustomFile);
            // A missing file ends the handler with no row and no event.
            if (!exists) return;

            AttachmentItem item = CreateAttachmentItem();
            // SetGuid gets false here and true in AddCustomAttachment; here a false return drops
            // the item before it joins the table.
            if (!item.SetGuid(args.FileGuid, false)) {
                // file failed to load <- simulate that file wasn't uploaded
                return;
            }

            // Added before UpdateItemCount, so the saved count and the new ID include this row;
            // with two rows already present it becomes Item2.
            _table.Controls.Add(item);

            item.ClientData = args.ClientData;
            UpdateItemCount();

            AttachmentItemEventArgs e = new AttachmentItemEventArgs(item);

            try {
                // maybe someone will remove it on added; so check file again in finally
                OnAttachmentAdded(e);
            } finally {
                // The check uses e.Item.FileGuid and runs even if a handler throws, so a row whose
                // file is gone is taken out again, while the exception still propagates.
                exists = GetUploaderProvider().GetInfo(e.Item.FileGuid, out filename, out filesize, out isCustomFile);
                if (!exists) {
                    _table.Controls.Remove(item);
                    UpdateItemCount();
                }
            }

            // Binding waits until handlers have had their chance to delete the file.
            if (exists) {
                item.DataBind();
            }
        }


        /// <summary>
        /// Builds an item not yet in the table: the template is instantiated into it if set, and
        /// AttachmentCreated fires before the caller adds it, for new uploads, custom files and
        /// rows rebuilt in CreateChildControls.
        /// </summary>
        protected virtual AttachmentItem CreateAttachmentItem()
        {
            AttachmentItem item = new AttachmentItem(this);
            if (_itemTemplate != null) item.DoApplyTemplate(_itemTemplate);
            OnAttachmentCreated(new AttachmentItemEventArgs(item));
            return item;
        }

        /// <summary>
        /// Recreates one empty item per saved row; while child controls are being built,
        /// GetAttachmentCount reads "!ItemCount" from view state, so a saved 3 yields Item0 to
        /// Item2, the same IDs as on the previous request, letting their state and events reattach.
        /// </summary>
        protected override void CreateChildControls()
        {
            base.CreateChildControls();

            int count = GetAttachmentCount();
            if (count > 0) {
                for (int i = 0; i < count; i++) {
                    AttachmentItem item = CreateAttachmentItem();
                    _table.Controls.Add(item);
                }
                RenameControls();
            }

        }


        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [TypeConverter(typeof(ReferenceConverter))]
        public IAttachmentProvider CustomProvider { get { return _customProvider; } set { _customProvider = value; } }
        protected internal IAttachmentProvider _customProvider;
        internal void CheckCustomProvider()
        {
            // Stops with a plain Exception before any item is created when no provider is set.
            if (_customProvider == null) throw new Exception("Missing CustomProvider");
        }
        
        /// <summary>
        /// Adds an item for a file from the custom provider; unlike OnFileUploaded it does not
        /// check the file first and raises no AttachmentAdded event, but it does data-bind the
        /// item.
        /// </summary>
        public void AddCustomAttachment(Guid fileguid)
        {
            EnsureChildControls();

            CheckCustomProvider();

            AttachmentItem item = CreateAttachmentItem();
            item.SetGuid(fileguid, true);
            _table.Controls.Add(item);
            UpdateItemCount();
            item.DataBind();
        }

        /// <summary>
        /// Must follow every add or removal: it stores the row count for the next request's
        /// CreateChildControls and renumbers IDs; hidden rows still count because they remain in
        /// the table.
        /// </summary>
        protected internal void UpdateItemCount()
        {
            ViewState["!ItemCount"] = _table.Controls.Count;
            RenameControls();            
        }


        protected internal void RenameControls()
        {
            // IDs follow position, so a removal shifts later IDs down: removing Item1 of three
            // makes the old Item2 become Item1.
            for (int i = 0; i < _table.Controls.Count; i++) {
                _table.Controls[i].ID = "Item" + i;
            }
        }


        /// <summary>
        /// Before child controls exist the view-state value is returned, 0 if none was saved;
        /// afterwards the live row count, hidden rows included.
        /// </summary>
        public int GetAttachmentCount() {
            if (ChildControlsCreated) return _table.Controls.Count;
            object x = ViewState["!ItemCount"]; 
            return (x == null) ? 0 : (int)x;
        }

        public void DeleteAttachment(int index) {
            EnsureChildControls();
            // An index outside 0 to count - 1 throws ArgumentOutOfRangeException from the table
            // indexer.
            _table[index].DoDelete();
        }

        public void DeleteUncheckedAttachments() {
            EnsureChildControls();
            int count = GetAttachmentCount();
            // Walking from the end keeps the indexes not yet visited valid if DoDelete takes rows
            // out of the table.
            for (int i = count - 1; i >= 0; i--) {
                if (!_table[i].Checked) {
                    _table[i].DoDelete();
                }
            }
            // Run once after the loop so the saved count and IDs reflect every deletion.
            UpdateItemCount();
        }

        public void DeleteAllAttachments()
        {
            EnsureChildControls();
            int count = GetAttachmentCount();
            // Same backward walk as DeleteUncheckedAttachments, without the Checked test.
            for (int i = count - 1; i >= 0; i--) {
                _table[i].DoDelete();
            }
            UpdateItemCount();
        }




        /// <summary>
        /// Renders as an HTML table whose child controls are the AttachmentItem rows; every display
        /// option comes from its parent UploadAttachments.
        /// </summary>
        internal class AttachmentTable : WebControl
        {
            private UploadAttachments _parent;

            public AttachmentTable(UploadAttachments parent) : base(HtmlTextWriterTag.Table)
            {
                _parent = parent;
                // A fixed ID keeps the table, and so the item IDs under it, the same on every
                // request.
                ID = "_Table";
            }

            protected override System.Web.UI.WebControls.Style CreateControlStyle()
            {
                // Keeping the style in this control's ViewState lets UploadAttachments.TableStyle
                // cast ControlStyle to TableStyle and have its settings persisted.
                return new TableStyle(ViewState);
            }

            public AttachmentItem this[int index] {
                get {
                    // Both bounds are checked so callers get ArgumentOutOfRangeException naming
                    // the index; the cast expects every child to be an AttachmentItem.
                    if (index < 0) throw new ArgumentOutOfRangeException("index", index, "Index must large or equals to zero");
                    if (index >= Controls.Count) throw new ArgumentOutOfRangeException("index", index, "Index out of range");
                    return (AttachmentItem)Controls[index];
                }
            }

            public AttachmentItem[] GetItems()
            {
                // The parent's child controls are ensured first so an early call still sees the
                // rebuilt items; the result is a snapshot array.
                _parent.EnsureChildControls();
                AttachmentItem[] list = new AttachmentItem[Controls.Count];
                Controls.CopyTo(list, 0);
                return list;
            }
            
            protected override void AddAttributesToRender(HtmlTextWriter writer)
            {
                base.AddAttributesToRender(writer);
                writer.AddAttribute(HtmlTextWriterAttribute.Cellspacing, "1");
                writer.AddAttribute(HtmlTextWriterAttribute.Cellpadding, "2");
                writer.AddAttribute("style", _parent.AttachmentTableStyle);
                // Minimum width follows the progress panel: a ProgressPanelWidth of 300 gives
                // min-width:280px.
                writer.AddStyleAttribute("min-width", (_parent.ProgressPanelWidth - 20) + "px");

                // The default class is added only when no CssClass is set.
                if (Util.IsNullOrEmpty(this.CssClass)) writer.AddAttribute(HtmlTextWriterAttribute.Class, "AjaxUploaderAttachmentsTable");
            }

            protected override void RenderContents(HtmlTextWriter writer)
            {
                // With a header style set, its attributes are used and the default class is added
                // only if that style has no CssClass; without one, the default class is used
                // alone.
                if (_parent.ShowTableHeader) {
                    if (_parent._headerRowStyle != null) {
                        _parent._headerRowStyle.AddAttributesToRender(writer);
                        if (Util.IsNullOrEmpty(_parent._headerRowStyle.CssClass))
                        {
                            writer.AddAttribute(HtmlTextWriterAttribute.Class, "AjaxUploaderAttachmentsTableRow", false);
                        }
                    }
                    else
                    {
                        writer.AddAttribute(HtmlTextWriterAttribute.Class, "AjaxUploaderAttachmentsTableRow", false);
                    }
                    writer.AddAttribute("style", _parent.AttachmentTRStyle);
                    writer.RenderBeginTag(HtmlTextWriterTag.Tr);
                    // The raw header template is followed by one cell each for a template in
                    // AnotherCell position, action buttons and remove buttons, depending on the
                    // parent's settings.
                    writer.Write(_parent.TableHeaderTemplate);
                    if (_parent.ItemTemplate != null && _parent.ItemTemplatePosition == AttachmentItemTemplatePosition.AnotherCell)
                    {
                        writer.Write("<td nowrap='nowrap'>" + this._parent.TemplateHeaderText + "</td>");
                    }
                    if (_parent.ShowActionButtons)
                    {
                        writer.Write("<td nowrap='nowrap'>" + this._parent.ActionHeaderText + "</td>");
                    }
                    if (_parent.ShowRemoveButtons)
                    {
                        writer.Write("<td nowrap='nowrap'>" + this._parent.RemoveHeaderText + "</td>");
                    }
                    writer.RenderEndTag();
                }

                // we need to overload text format for every item
                // this needed because default item templates are processed at parent level
                string t = _parent.ItemTextTemplate;
                string d = _parent.DirtyText;

                // Hidden items get no row; each visible one gets a tr with the parent's row style
                // and default class, and renders its own cells inside it.
                foreach (AttachmentItem item in Controls) {
                    if (item.Visible) {
                        
                        writer.AddAttribute("style", _parent.AttachmentTRStyle);
                        writer.AddAttribute(HtmlTextWriterAttribute.Class, "AjaxUploaderAttachmentsTableRow", false);
                        writer.RenderBeginTag(HtmlTextWriterTag.Tr);
                            
                        // Set just before each item renders, so every row uses the parent's
                        // current values.
                        item.TextTemplate = t; item.DirtyText = d;
                        item.RenderControl(writer);

                        writer.RenderEndTag(); // </tr>
                    }
                }
            }

        }

    }
}
