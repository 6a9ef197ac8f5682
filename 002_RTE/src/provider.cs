/*
 * Uploader options: advanced switches that turn off Silverlight, Flash versions or HTML5, the
 * upload transport with Auto first, the cursor, the progress bar style and the add-on button mode.
 */
namespace RTE
{
    public enum UploaderAdvancedOption
    {
        NoSilverlight,
        NoFlash,
        NoFlash10,
        NoFlash89,
        NoFlash8,
        NoFlash9,
        SuggestUploadType,
        NoHtml5
    }

    public enum UploadType
    {
        Auto,
        Flash,
        Silverlight,
        IFrame,
        HTML5
    }

    public enum UploadCursor
    {
        Auto,
        Arrow,
        Hand
    }

    public enum ProgressBarType
    {
        Blocks,
        Continuous
    }

    public enum UploadAddonButtonMode
    {
        Auto,
        Mask,
        Replace,
        Warning
    }
}
