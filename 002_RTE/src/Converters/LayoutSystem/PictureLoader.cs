/*
 * Loads images by path, resolved against an optional base URI, either from a local file or by
 * download. Each result is cached under its exact path string, so repeated loads return the same
 * Image. Any failure yields a blank 20 by 20 ARGB bitmap, which is cached like a real image.
 */
using System;
using System.Collections;
using System.Drawing;
using System.IO;
using System.Drawing.Imaging;
using System.Web;
using RTE.Converters.CodeLib;

namespace RTE.Converters.LayoutSystem
{
    #region Picture Loader
    /// <summary>
    /// A picture loader which loads picture into an Image object
    /// and caches the loaded images
    /// </summary>
    internal class PictureLoader
    {
        public Uri BaseUri;

        private Hashtable Cache = new Hashtable();

        public PictureLoader()
        {
        }

        public PictureLoader(Uri docUri)
        {
            BaseUri = docUri;
        }

        public System.Drawing.Image Load(string path)
        {
            if (!Cache.ContainsKey(path)) 
            {
                // Paths that differ only in spelling are cached separately.
                Cache[path] = ReLoad(path);
            }

            return (System.Drawing.Image) Cache[path];
        }

        public System.Drawing.Image ReLoad(string path)
        {
            try
            {
                // Without BaseUri, a relative path makes the Uri constructor throw, and the catch
                // returns the blank bitmap.
                Uri uri = BaseUri == null ? new Uri(path) : new Uri(BaseUri, path);

                string localPath;
                if (uri.IsFile)
                {
                    // Unescapes the local path, so %20 becomes a space before the file is opened.
                    localPath = HttpUtility.UrlDecode(uri.LocalPath);
                    return System.Drawing.Image.FromStream(new FileStream(localPath, FileMode.Open, FileAccess.Read));
                }
                else
                {
                    FileDownloader downloader = new FileDownloader();
                    MemoryStream memStream = new MemoryStream();
                    downloader.Download(uri, 0, memStream);

                    // Writing leaves the stream positioned at its end, so it is rewound before the
                    // image is decoded.
                    memStream.Position = 0;

                    return System.Drawing.Image.FromStream(memStream);
                }
            }
            catch
            {
                return new Bitmap(20, 20, System.Drawing.Imaging.PixelFormat.Format32bppArgb);
            }
        }
    }
    #endregion
}
