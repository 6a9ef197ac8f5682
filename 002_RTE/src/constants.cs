/*
 * Shared delegate signatures for HTML filter checks, security setting assignment, and upload,
 * filter and persisted-file events, plus a long-backed flag set for AJAX method behaviour.
 */
namespace RTE
{
    using System;

    /// <summary>
    /// Backed by long, so up to 64 flags fit; None is zero and UpdateControlContent is the only set
    /// bit.
    /// </summary>
    [Flags]
    internal enum RTEAjaxMethodBehavior : long
    {
        None = 0,
        UpdateControlContent = 1L
    }

    internal delegate bool CheckStyleFunction(string nodelower, string attrlower, string value);
    internal delegate bool CheckTagFunction(string namelower);
    internal delegate bool CheckAttrFunction(string nodelower, string attrlower, string value);

    internal delegate void ConfigSecuritySetter(ConfigSecurity item, object value);

    public delegate void PersistedFileEventHandler(object sender, PersistedFileEventArgs args);
    public delegate void RTEFilterEventHandler(object sender, RTEFilterEventArgs args);
    public delegate void UploadFileEventHandler(object sender, UploadFileEventArgs args);
    public delegate void UploadImageEventHandler(object sender, UploadImageEventArgs args);
    public delegate void UploaderBatchEventHandler(object sender, UploaderEventArgs[] args);
    public delegate void UploaderEventHandler(object sender, UploaderEventArgs args);
}
