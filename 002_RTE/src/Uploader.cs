/*
 * Builds an upload control from its own child controls: an insert button, and a hidden progress
 * panel that holds a status label and a cancel button. Wherever an ID property is blank, the
 * matching internal child stands in, and its ID is substituted when the base class writes ID
 * attributes. Children skip the normal child pass; Render draws them explicitly after base.Render.
 * Text and style properties forward straight to the children.
 */
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Web.UI;
using System.Web.UI.WebControls;
using RTE.Design;
namespace RTE {
   [Themeable(true)]
   [Designer(typeof(UploaderDesigner))]
   internal class Uploader : UploaderBase, INamingContainer{
      const string DefaultInsertText = "Upload a file";
      NoValidationButton _insert = new NoValidationButton();
      NoValidationButton _cancel = new NoValidationButton();
      Panel _progress = new Panel();
      Label _progressText = new Label();

      /// <summary>
      /// The fixed IDs keep child IDs predictable under this naming container. The label and cancel
      /// button sit inside the progress panel, so hiding the panel hides them too.
      /// </summary>
      public Uploader(){
         _insert.ID = "_Insert";
         _cancel.ID = "_Cancel";
         _progress.ID = "_Progress";
         _progressText.ID = "_ProgressText";
         _insert.Text = DefaultInsertText;
         _cancel.Text = "Cancel";
         _progressText.Text = "Uploading...";
         Controls.Add(_insert);
         Controls.Add(_progress);
         _progress.Controls.Add(_progressText);
         _progress.Controls.Add(_cancel);
      }

      [Browsable(false)]
      [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
      public Button InsertButton{
         get{
            return _insert;
         }
      }

      [Browsable(false)]
      [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
      public Panel ProgressPanel{
         get{
            return _progress;
         }
      }

      [Browsable(false)]
      [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
      public Label ProgressLabel{
         get{
            return _progressText;
         }
      }

      [Browsable(false)]
      [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
      public Button CancelButton{
         get{
            return _cancel;
         }
      }

      /// <summary>
      /// The value is stored on the insert button itself, so setting this also changes
      /// InsertButton.Text, and the reverse.
      /// </summary>
      [
      Category("Appearance"),
      DefaultValue(DefaultInsertText),
      Description(""),
      ]
      public override string InsertText{
         get{
            return _insert.Text;
         }
         set{
            _insert.Text = value;
         }
      }

      [
      Category("Appearance"),
      DefaultValue("Cancel"),
      ]
      public string CancelText{
         get{
            return _cancel.Text;
         }

         set{
            _cancel.Text = value;
         }
      }

      [PersistenceMode(PersistenceMode.InnerProperty)]
      [DefaultValue(null)]
      [NotifyParentProperty(true)]
      [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
      [Category("Styles")]
      public Style InsertButtonStyle{
         get{
            return _insert.ControlStyle;
         }
      }

      [PersistenceMode(PersistenceMode.InnerProperty)]
      [DefaultValue(null)]
      [NotifyParentProperty(true)]
      [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
      [Category("Styles")]
      public PanelStyle ProgressPanelStyle{
         get{
            // The cast relies on Panel creating a PanelStyle as its control style.
            return (PanelStyle)(_progress.ControlStyle);
         }
      }

      [PersistenceMode(PersistenceMode.InnerProperty)]
      [DefaultValue(null)]
      [NotifyParentProperty(true)]
      [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
      [Category("Styles")]
      public Style ProgressLabelStyle{
         get{
            return _progressText.ControlStyle;
         }
      }

      [PersistenceMode(PersistenceMode.InnerProperty)]
      [DefaultValue(null)]
      [NotifyParentProperty(true)]
      [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
      [Category("Styles")]
      public Style CancelButtonStyle{
         get{
            return _cancel.ControlStyle;
         }
      }

      /// <summary>
      /// When no explicit ID is given for a role, the internal child's ID is used instead. For
      /// example, an empty browseid with buttonName "CancelButtonID" becomes "_Cancel". Unknown
      /// names and non-empty IDs pass through unchanged.
      /// </summary>
      protected override void AddControlIDToAttribute(HtmlTextWriter writer, string browseid, string buttonName){
         if (Util.IsNullOrEmpty(browseid)) {
            switch (buttonName){
               case "InsertButtonID":
                  browseid = _insert.ID;
                  break;
               case "ProgressCtrlID":
                  browseid = _progress.ID;
                  break;
               case "ProgressTextID":
                  browseid = _progressText.ID;
                  break;
               case "CancelButtonID":
                  browseid = _cancel.ID;
                  break;
            }
         }
         base.AddControlIDToAttribute(writer, browseid, buttonName);
      }

      /// <summary>
      /// Only roles not bound to an external ID are shown in the designer.
      /// </summary>
      protected override void RenderDesignMode(HtmlTextWriter writer){
         if (Util.IsNullOrEmpty(InsertButtonID))
            InsertButton.RenderControl(writer);
         if (Util.IsNullOrEmpty(ProgressCtrlID))
            ProgressPanel.RenderControl(writer);
      }

      /// <summary>
      /// This is left empty so the children are not written a second time, since Render places them
      /// itself.
      /// </summary>
      protected override void RenderChildren(HtmlTextWriter writer){

      }

      protected override void Render(HtmlTextWriter writer){

         base.Render(writer);

         // Children are emitted only outside design mode and only when the browser supports the
         // upload script. Otherwise just the base output appears.
         if (IsDesignMode)
            return;
         if (IsBrowserSupportUploadScript){
            RenderInsertButton(writer);
            RenderProgressCtrl(writer);
         }
      }

      protected virtual void RenderProgressCtrl(HtmlTextWriter writer){
         //by default user doesn't specify the progress panel, so render the panel internally
         if (Util.IsNullOrEmpty(ProgressCtrlID)){
            // The pending style attribute lands on the panel's opening tag, so the panel starts
            // hidden.
            writer.AddStyleAttribute("display", "none");
            // When an external cancel button is bound, the internal one is suppressed so only one
            // cancel control appears.
            if (!Util.IsNullOrEmpty(CancelButtonID))
               _cancel.Visible = false;
            _progress.RenderControl(writer);
         }
      }

      protected virtual void RenderInsertButton(HtmlTextWriter writer){
         //by default user doesn't specify the insert text button, so render internal button
         if (Util.IsNullOrEmpty(InsertButtonID)) {
            _insert.RenderControl(writer);
         }
      }

      /// <summary>
      /// This button never triggers page validation, and its fixed validation group keeps it apart
      /// from groups used by the page's validators.
      /// </summary>
      class NoValidationButton : Button{
         public NoValidationButton(){
            ViewState["CausesValidation"] = false;
            ViewState["ValidationGroup"] = "AjaxUploaderNoValidation";
         }

         /// <summary>
         /// Exposes the protected view state to this assembly.
         /// </summary>
         internal StateBag StateBag{
            get{
               return this.ViewState;
            }
         }
      }
   }
}
