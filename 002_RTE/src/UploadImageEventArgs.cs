/*
 * Bundles an uploaded image's stream, decoded image and file name with the size limits,
 * large-image mode and watermark choices for handlers.
 */
using System;
using System.IO;
using System.Drawing;
using System.Collections;

namespace RTE
{
    public class UploadImageEventArgs : EventArgs
    {
        public Stream Stream;
        public Image Image;
        public string FileName;

        public string LargeImageMode;
        public int MaxImageWidth;
        public int MaxImageHeight;
        public bool DrawWatermarks;
        public ArrayList Watermarks;
    }
}
