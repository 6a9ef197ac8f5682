/*
 * Declares the callback signature for download progress notifications.
 */
namespace RTE.Converters.CodeLib
{
    internal delegate void DownloadProgressHandler(object sender, DownloadEventArgs e);
}
