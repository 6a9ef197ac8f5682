/*
 * Public enums for editor settings: URL form, licence, paste, save button, text direction, editing
 * mode, document type, Enter key tag, browser, context menu, resize and render mode. Most of them
 * begin with Default at zero, so an unassigned setting reads as Default.
 */
namespace RTE
{
    using System;
    using System.Web.UI;

    public enum RTEURLType
    {
        Default,
        SiteRelative,
        Absolute
    }

    [Flags]
    public enum EnumRTELicense
    {
        RichTextEditor = 0
    }

    public enum RTEPasteMode
    {
        Default,
        Disabled,
        Paste,
        PasteText,
        PasteWord,
        ConfirmWord
    }

    public enum RTESaveButtonMode
    {
        Default,
        None,
        Submit
    }

    public enum RTETextDirection
    {
        Default,
        LeftToRight,
        RightToLeft
    }

    public enum RTEEditorMode
    {
        Default,
        Design,
        Source,
        Preview
    }

    public enum RTEDesignDocType
    {
        Default,
        HTML5,
        HTML4,
        XHTML
    }

    public enum RTEEnterKeyTag
    {
        Default,
        BR,
        P,
        DIV
    }

    /// <summary>
    /// Unknown is zero, so an unset browser type reads as Unknown rather than as any named browser.
    /// </summary>
    public enum RTEBrowserType
    {
        Unknown,
        Downlevel,
        WinIE,
        MacIE,
        Firefox,
        Opera,
        Safari,
        Chrome
    }

    public enum RTEContextMenuMode
    {
        Default,
        Simple,
        Minimal
    }

    public enum RTEResizeMode
    {
        Default,
        Disabled,
        ResizeHeight,
        ResizeWidth,
        ResizeBoth,
        AutoAdjustHeight
    }

    /// <summary>
    /// This enum has no Default member; RichOrSimple is zero, so it is the value an unset field
    /// takes.
    /// </summary>
    public enum RTERenderMode
    {
        RichOrSimple,
        RichOrBBCode,
        Simple,
        BBCode,
        RichOnly
    }
}
