/*
 * Declares serializable data shapes for a file-storage feature. Storage holds a storage's
 * identity, allowed types, size and image limits, and per-operation permissions, and LoadFrom
 * copies these from a ConfigSecurity object. FolderItem adds a listing of PathItem entries to
 * those settings. FolderInfo, FolderNode and StripTagOption carry folder limits, a folder tree and
 * tag-stripping choices.
 */
using System;

namespace RTE
{
    /// <summary>
    /// Every strip flag is off unless set.
    /// </summary>
    public class StripTagOption
    {
        public bool StripScriptTags = false;
        public bool StripIframeTags = false;
        public bool StripLinkTags = false;
        public bool StripStyleTags = false;
    }

    [Serializable]
    public class Storage
    {
        public string ID;
        public string Name; 

        public string UrlPath;

        public string Category;
        public string UrlPrefix;
        
        public string Extensions;
        public string MimeTypes;

        public long MaxFileSize;
        public long MaxFolderSize;
        public int MaxImageWidth;
        public int MaxImageHeight;

        /// <summary>
        /// Copies identity, type filters, all eleven permissions and the four limits. UrlPath,
        /// Category and UrlPrefix are not touched and keep their earlier values.
        /// </summary>
        public void LoadFrom(ConfigSecurity sec)
        {
            ID = sec.StorageId;
            Name = sec.StorageName;
            Extensions = sec.Extensions;
            MimeTypes = sec.MimeTypes;

            AllowUpload = sec.AllowUpload;
            AllowCopyFile = sec.AllowCopyFile;
            AllowMoveFile = sec.AllowMoveFile;
            AllowRenameFile = sec.AllowRenameFile;
            AllowDeleteFile = sec.AllowDeleteFile;
            AllowOverride = sec.AllowOverride;
            AllowCreateFolder = sec.AllowCreateFolder;
            AllowCopyFolder = sec.AllowCopyFolder;
            AllowMoveFolder = sec.AllowMoveFolder;
            AllowRenameFolder = sec.AllowRenameFolder;
            AllowDeleteFolder = sec.AllowDeleteFolder;
            
            MaxFileSize = sec.MaxFileSize;
            MaxFolderSize = sec.MaxFolderSize;
            MaxImageWidth = sec.MaxImageWidth;
            MaxImageHeight = sec.MaxImageHeight;
        }

        public bool AllowUpload = false;
        public bool AllowCopyFile = false;
        public bool AllowMoveFile = false;
        public bool AllowRenameFile = false;
        public bool AllowDeleteFile = false;
        public bool AllowOverride = false;
        public bool AllowCreateFolder = false;
        public bool AllowCopyFolder = false;
        public bool AllowMoveFolder = false;
        public bool AllowRenameFolder = false;
        public bool AllowDeleteFolder = false;
    }

    [Serializable]
    public class FolderItem : Storage
    {
        public PathItem[] Items;
    }

    [Serializable]
    public class FolderInfo
    {
        public long FolderSize;

        public string Extensions;
        public string MimeTypes;

        public string LargeImageMode;
        public long MaxFileSize;
        public long MaxFolderSize;
        public int MaxImageWidth;
        public int MaxImageHeight;
    }

    [Serializable]
    public class FolderNode
    {
        public string Name;
        /// <summary>
        /// Child folders nest recursively to form a tree.
        /// </summary>
        public FolderNode[] SubNodes;
    }

    [Serializable]
    public class PathItem
    {
        public bool IsFolder;

        public string Name;
        public string Text;

        public long Size;
        public double Time;

        public int Width;
        public int Height;

        public string Thumbnail;

        /// <summary>
        /// Uses the same five extensions as FileFilter.Image and ignores case. Thus "photo.JPG" is
        /// an image and "photo.jpg.zip" is not. The null check only triggers when Name is null.
        /// </summary>
        internal bool IsImage()
        {
            string ext = System.IO.Path.GetExtension(Name);
            if (ext == null) return false;
            switch (ext = ext.ToLower())
            {
                case ".jpeg":
                case ".jpg":
                case ".gif":
                case ".png":
                case ".bmp":
                    return true;
                default:
                    return false;
            }
        }
    }
}
