/*
 * Represents one stored upload, known by its Guid, name and size, and sends each file operation to
 * the provider of the uploader that built it.
 */
using System;
using System.IO;

namespace RTE
{
    public class MvcUploadFile
    {
        /// <summary>
        /// Set by MvcUploader.InternalGetFile; when that uploader has been disposed, every
        /// operation below throws ObjectDisposedException from GetUploaderProvider.
        /// </summary>
        internal IAjaxUploader _uploader;
        internal Guid _guid;
        internal string _filename;
        internal int _filesize;

        internal MvcUploadFile()
        {
        }

        public Guid FileGuid
        {
            get { return _guid; }
        }

        public string FileName
        {
            get { return _filename; }
        }

        public int FileSize
        {
            get { return _filesize; }
        }

        public void Delete()
        {
            _uploader.GetUploaderProvider().Delete(FileGuid);
        }

        public void MoveTo(string newpath)
        {
            // Null is rejected before path resolution so the caller sees which argument was
            // missing.
            if (newpath == null)
                throw new ArgumentNullException("newpath");
            // The path passed in is turned into a full path by Util.GetFullPath before the
            // provider receives it.
            newpath = Util.GetFullPath(newpath);
            _uploader.GetUploaderProvider().MoveTo(FileGuid, newpath);
        }

        public void CopyTo(string newpath)
        {
            if (newpath == null)
                throw new ArgumentNullException("newpath");
            newpath = Util.GetFullPath(newpath);
            _uploader.GetUploaderProvider().CopyTo(FileGuid, newpath);
        }

        public Stream OpenStream()
        {
            return _uploader.GetUploaderProvider().OpenStream(FileGuid);
        }

        public bool ProviderSupportFS
        {
            get
            {
                UploaderProvider provider = _uploader.GetUploaderProvider();
                return provider.SupportFS;
            }
        }

        /// <summary>
        /// Only providers that keep files on disk can give a path; other providers raise an
        /// exception here rather than returning null.
        /// </summary>
        public string GetTempFilePath()
        {
            UploaderProvider provider = _uploader.GetUploaderProvider();
            if (!provider.SupportFS)
                throw new Exception("UploaderProvider does not support file system.");
            return provider.GetFSPath(FileGuid);
        }
    }
}
