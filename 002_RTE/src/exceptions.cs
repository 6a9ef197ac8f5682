/*
 * Declares the attachment item event delegate, plus enums that choose an item's removal behaviour
 * and where its template is placed.
 */
namespace RTE
{
    internal delegate void AttachmentItemEventHandler(object sender, AttachmentItemEventArgs args);

    public enum AttachmentItemBehavior
    {
        None,
        HideAndUncheck,
        Delete,
        AutoRemove
    }

    public enum AttachmentItemTemplatePosition
    {
        AnotherCell,
        ReplaceText,
        BeforeText,
        AfterText,
        BeforeCheckBox,
        AfterCheckBox
    }
}
