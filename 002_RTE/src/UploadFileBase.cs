/*
 * Extends the Uploader control with a themeable label style for listed items and two text
 * settings, DirtyText and ItemTextTemplate, all kept in view state. The style is created only on
 * first access. SaveViewState packs the base state and the style's state into a Pair, and
 * LoadViewState unpacks the same shape in the same order. Both text properties are stored in
 * ViewState and fall back to fixed defaults when unset.
 */
namespace RTE
{
    using System;
    using System.ComponentModel;
    using System.Web.UI;
    using System.Web.UI.WebControls;

    [ThemeableAttribute(true)]
    internal abstract class UploadFileBase : Uploader
    {
        private const string DefaultItemTextTemplate = "{0} {1} ({2})";
        /// <summary>
        /// Stays null until ItemLabelStyle is first read, so an unused style adds nothing to view
        /// state.
        /// </summary>
        protected internal Style _itemLabelStyle;

        [PersistenceModeAttribute(PersistenceMode.InnerProperty), CategoryAttribute("Styles"), NotifyParentProperty(true), DefaultValueAttribute((string) null), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Content)]
        public Style ItemLabelStyle
        {
            get
            {
                if (_itemLabelStyle == null)
                {
                    _itemLabelStyle = new Style();

                    // A style created after tracking has begun must start tracking at once, or
                    // changes made to it later in the request would not be saved.
                    if (IsTrackingViewState)
                    {
                        ((IStateManager) _itemLabelStyle).TrackViewState();
                    }
                }

                return _itemLabelStyle;
            }
        }

        protected override void LoadViewState(object savedState)
        {
            // Expects the Pair built by SaveViewState: First holds the base state and Second holds
            // the style state.
            Pair myState = (Pair) savedState;
            base.LoadViewState(myState.First);

            // Second is null when no style existed at save time, and then the style is left
            // uncreated.
            if (myState.Second != null)
            {
                ((IStateManager) ItemLabelStyle).LoadViewState(myState.Second);
            }
        }

        protected override object SaveViewState()
        {
            Pair myState = new Pair();
            myState.First = base.SaveViewState();

            if (_itemLabelStyle != null)
            {
                myState.Second = ((IStateManager) _itemLabelStyle).SaveViewState();
            }

            return myState;
        }

        protected override void TrackViewState()
        {
            base.TrackViewState();

            // Only a style that already exists is started here; one created later begins tracking
            // in the ItemLabelStyle getter.
            if (_itemLabelStyle != null)
            {
                ((IStateManager) _itemLabelStyle).TrackViewState();
            }
        }

        [DefaultValue(" "), System.ComponentModel.Description("Use for property ItemTextTemplate. If an item is not created by AddCustomAttachment, the DirtyText will apply to ItemTextTemplate as {1}")]
        public string DirtyText
        {
            get
            {
                object obj = ViewState["DirtyText"];
                // Falls back to a single space when no value was stored.
                return (obj == null) ? " " : ((string) obj);
            }
            set
            {
                ViewState["DirtyText"] = value;
            }
        }

        [System.ComponentModel.Description("make the item text be a link to blank page. {0}=filename,{1}=DirtyText ,{2}=size,{3}=file-guid \r\n " +
                                           "for example <a target=_blank href='DownloadAttachment.Ashx?Guid={3}'>{0} {1} ({2})</a>"),
         DefaultValue("{0} {1} ({2})")]
        public string ItemTextTemplate
        {
            get
            {
                object obj = ViewState["ItemTextTemplate"];
                // Falls back to DefaultItemTextTemplate when no value was stored.
                return (obj == null) ? DefaultItemTextTemplate : ((string) obj);
            }
            set
            {
                ViewState["ItemTextTemplate"] = value;
            }
        }
    }
}
