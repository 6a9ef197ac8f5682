/*
 * Stores uploaded files under a GUID and lets upload handlers and page code look them up, persist,
 * move, copy, read and delete them. UploaderProvider defines that storage contract, and
 * CreateAndInit picks a concrete provider from the "RTE.AjaxUploader.Provider" app setting,
 * falling back to BuildinProvider; it can wrap the provider in an impersonation context that
 * Dispose releases. UploaderFileSystemProvider keeps each upload as one file in a temp directory,
 * and the file name encodes the state prefix, the GUID and the original name, so every lookup goes
 * through GetFSPath's wildcard search. UploaderEventArgs pairs an uploader with a GUID and
 * forwards each operation to that uploader's provider. ControlIDConverter supplies sorted control
 * IDs as a design-time drop-down.
 */
#region Using directives
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Collections;
using System.IO;
using System.Runtime.InteropServices;
using System.Security;
using System.Security.Cryptography;
using Microsoft.Win32;
using System.Web.UI.WebControls;
using System.Web.UI;
using System.Web;
using System.Web.UI.HtmlControls;
using System.ComponentModel.Design;

#endregion


namespace RTE {
    /// <summary>
    /// Event data for one uploaded file. It holds no file content itself: every operation asks the
    /// uploader's provider by FileGuid, so the provider must still hold the file.
    /// </summary>
    public class UploaderEventArgs {
        private UploaderBase _uploader;
        private string _filename;
        private Guid _guid;
        /// <summary>
        /// -1 means the size is not known yet; FileSize then fetches it on first read.
        /// </summary>
        private int _filesize = -1;
        private string _clientdata = null;

        /// <summary>
        /// Reads the name and size from the provider at once and discards the persist flag. For an
        /// unknown GUID the file-system provider yields a null name and size 0.
        /// </summary>
        public UploaderEventArgs(UploaderBase uploader, Guid guid) {
            if (uploader == null) throw new ArgumentNullException("uploader");
            _uploader = uploader;
            _guid = guid;
            bool persist;
            uploader.GetUploaderProvider().GetInfo(guid, out _filename, out _filesize, out persist);
        }

        /// <summary>
        /// The size stays -1 here, so the first FileSize read queries the provider.
        /// </summary>
        public UploaderEventArgs(UploaderBase uploader, Guid guid, string filename) {
            if (uploader == null) throw new ArgumentNullException("uploader");
            if (filename == null) throw new ArgumentNullException("filename");
            _uploader = uploader;
            _filename = filename;
            _guid = guid;
        }

        public UploaderEventArgs(UploaderBase uploader, Guid guid, string filename, int filesize) {
            if (uploader == null) throw new ArgumentNullException("uploader");
            if (filename == null) throw new ArgumentNullException("filename");
            _uploader = uploader;
            _filename = filename;
            _filesize = filesize;
            _guid = guid;
        }

        public string ClientData {
            // A null value reads back as an empty string, so callers need no null check.
            get { return _clientdata == null ? "" : _clientdata; }
            set { _clientdata = value; }
        }
        public string FileName {
            get { return _filename; }
        }
        public Guid FileGuid {
            get { return _guid; }
        }
        public int FileSize {
            get {
                // The size is cached after the first lookup; a provider answer of -1 would be
                // fetched again on each read.
                if (_filesize == -1) _filesize = _uploader.GetUploaderProvider().GetSize(FileGuid);
                return _filesize;
            }
        }

        /// <summary>
        /// Does nothing; the persisted state is set through InternalPersist and checked by
        /// EnsurePersisted.
        /// </summary>
        [Obsolete("This property is not used any more. A file should be marked as persisted after validation.")]
        public void Persist() { }

        internal void InternalPersist() {
            _uploader.GetUploaderProvider().Persist(FileGuid);
        }

        /// <summary>
        /// Throws when the provider no longer has the file, or when it is still in the uploading
        /// state (for the file-system provider, a name without the "persisted." prefix).
        /// </summary>
        internal void EnsurePersisted() {
            string name;
            int size;
            bool persisted;
            bool suc = _uploader.GetUploaderProvider().GetInfo(FileGuid, out name, out size, out persisted);
            if (!suc) throw new Exception("File not exists");
            if (!persisted) throw new Exception("Invalid persist status!");
        }

        public bool ProviderSupportFS {
            get {
                UploaderProvider p = _uploader.GetUploaderProvider();
                return p.SupportFS;
            }
        }

        /// <summary>
        /// Only providers with SupportFS expose a physical path; any other provider throws here
        /// instead of returning null.
        /// </summary>
        public string GetTempFilePath() {
            UploaderProvider p = _uploader.GetUploaderProvider();
            if (!p.SupportFS) throw new Exception("UploaderProvider does not support file system.");
            return p.GetFSPath(FileGuid);
        }

        public void Delete() {
            _uploader.GetUploaderProvider().Delete(FileGuid);
        }

        /// <summary>
        /// A relative path is resolved through Util.GetFullPath first. On a provider without
        /// file-system support the base MoveTo copies, and the stored file stays in place.
        /// </summary>
        public void MoveTo(string newpath) {
            if (newpath == null) throw new ArgumentNullException("newpath");
            newpath = Util.GetFullPath(newpath);
            _uploader.GetUploaderProvider().MoveTo(FileGuid, newpath);
        }

        public void CopyTo(string newpath) {
            if (newpath == null) throw new ArgumentNullException("newpath");
            newpath = Util.GetFullPath(newpath);
            _uploader.GetUploaderProvider().CopyTo(FileGuid, newpath);
        }

        /// <summary>
        /// The caller owns the returned stream and must dispose it.
        /// </summary>
        public Stream OpenStream() {
            return _uploader.GetUploaderProvider().OpenStream(FileGuid);
        }
    }


    /// <summary>
    /// Design-time converter that offers the IDs of the controls in the designer container as a
    /// list of suggestions.
    /// </summary>
    internal class ControlIDConverter : StringConverter {
        private object[] GetControls(IContainer container) {
            ComponentCollection com = container.Components;
            ArrayList arr = new ArrayList();
            Control ctrl;
            foreach (IComponent c in com) {
                ctrl = c as Control;
                // Components that are not Controls, and Controls without an ID, are left out.
                if (ctrl != null && !Util.IsNullOrEmpty(ctrl.ID)) {
                    arr.Add(string.Copy(ctrl.ID));
                }
            }
            // Comparer.Default sorts the ID strings using the current culture.
            arr.Sort(Comparer.Default);
            return arr.ToArray();
        }

        public override StandardValuesCollection GetStandardValues(ITypeDescriptorContext context) {
            if (context != null && context.Container != null) {
                object[] objArray1 = this.GetControls(context.Container);
                if (objArray1 != null) {
                    return new StandardValuesCollection(objArray1);
                }
            }
            // With no design container there is no list to offer, so null is returned.
            return null;
        }

        public override bool GetStandardValuesExclusive(ITypeDescriptorContext context) {
            // False lets the designer accept a typed ID that is not in the list.
            return false;
        }

        public override bool GetStandardValuesSupported(ITypeDescriptorContext context) {
            return true;
        }
    }


    /// <summary>
    /// Storage contract for uploads keyed by GUID; the concrete type comes from CreateAndInit.
    /// </summary>
    public abstract class UploaderProvider : IDisposable {
        /// <summary>
        /// Impersonation context started by CreateAndInit and released by Dispose, or released
        /// right away when initialisation fails.
        /// </summary>
        private IDisposable _imp;

        public abstract void Init(IAjaxUploader uploader, HttpContext context);
        public abstract void Save(Guid guid, string filename, Stream stream);
        public abstract void AppendData(Guid guid, string filename, Stream stream);
        public abstract bool GetInfo(Guid guid, out string filename, out int filesize, out bool persist);
        public abstract bool SupportFS { get; }
        public abstract string GetFSPath(Guid guid);
        public abstract void Persist(Guid guid);
        public abstract void UnPersist(Guid guid);
        public abstract void Delete(Guid guid);
        public abstract Stream OpenStream(Guid guid);


        /// <summary>
        /// The steps run in this order: create the provider, start impersonation, build a fallback
        /// uploader when none is given, then call Init, so Init already runs under the impersonated
        /// identity.
        /// </summary>
        internal static UploaderProvider CreateAndInit(HttpContext context, IAjaxUploader uploader, bool impersonate) {
            if (context == null) throw new ArgumentNullException("context");
            UploaderProvider p;

            string providername = Util.AppSettings["RTE.AjaxUploader.Provider"];
            if (!Util.IsNullOrEmpty(providername)) {
                // throwOnError is true, so a bad type name throws instead of falling back. The
                // type needs a public parameterless constructor and must derive from
                // UploaderProvider, or the cast throws.
                Type t = Type.GetType(providername, true);
                p = (UploaderProvider)Activator.CreateInstance(t);
            }
            else {
                p = new BuildinProvider();
            }
            if (impersonate) p._imp = ImpersonateHelper.Impersonate();

            // When no uploader is passed, a SecurityUploader is built from the request's
            // "ContextValue" upload parameter, which can override the temp directory.
            if (uploader == null) {
                SecurityUploader imp = new SecurityUploader();
                string str = Util.GetUploadParam(context, "ContextValue");
                if (!Util.IsNullOrEmpty(str)) {
                    try {
                        UploaderSecurity security = UploaderSecurity.SplitUploaderSecurity(str);
                        imp.LoadUploaderSecurity(security, context);
                    }
                    catch {
                        // The caller never receives p when this throws, so the impersonation is
                        // disposed here to avoid leaving it active.
                        if (p._imp != null) p._imp.Dispose();
                        throw;
                    }
                }
                uploader = imp;
            }

            if (p._imp == null) {
                p.Init(uploader, context);
            }
            else {
                try {
                    p.Init(uploader, context);
                }
                catch {
                    p._imp.Dispose();
                    throw;
                }
            }
            return p;
        }

        /// <summary>
        /// Opens the temp file read-only with shared reads and hands the stream to the stream
        /// overload; the source file remains afterwards.
        /// </summary>
        public virtual void Save(Guid guid, string filename, string temppath) {
            using (FileStream fs = new FileStream(temppath, FileMode.Open, FileAccess.Read, FileShare.Read)) {
                Save(guid, filename, fs);
            }
        }

        /// <summary>
        /// The default only supports the no-op case: a resume is accepted when the stored size
        /// already equals length, and any other length throws.
        /// </summary>
        public virtual void TrimToLength(Guid guid, long length) {
            if (this.GetSize(guid) == length) return;
            throw new Exception("The uploader provider " + this.GetType().Name + " do not support TrimToLength, uploader is not able to resume the progress");
        }

        /// <summary>
        /// Runs Maintain at most once per 10 seconds across all providers, because the lock and
        /// timestamp are static. For example, calls at 0 s and 4 s run it once, and a call at 12 s
        /// runs it again. Maintain itself runs after the lock is released.
        /// </summary>
        internal void InternalMaintain() {
            lock (_maintainLock) {
                DateTime now = DateTime.Now;
                TimeSpan len = now - _maintainTime;
                if (len.TotalSeconds < 10) return;
                _maintainTime = now;
            }
            Maintain();
        }

        public virtual void Maintain() { }

        private static object _maintainLock = new object();

        private static DateTime _maintainTime = DateTime.MinValue;

        private bool _isdisposed = false;
        /// <summary>
        /// Repeated calls do nothing, so the impersonation is released only once.
        /// </summary>
        public virtual void Dispose() {
            if (!_isdisposed) {
                _isdisposed = true;
                if (_imp != null) {
                    _imp.Dispose();
                    _imp = null;
                }
            }
        }
        public bool IsDisposed { get { return _isdisposed; } }

        /// <summary>
        /// Only GetInfo's return value matters here; the name, size and flag are discarded.
        /// </summary>
        public bool Exists(Guid guid) {
            string name;
            int size;
            bool persist;
            return this.GetInfo(guid, out name, out size, out persist);
        }

        /// <summary>
        /// On a miss this returns whatever GetInfo writes: null for the file-system provider.
        /// </summary>
        public string GetName(Guid guid) {
            string name;
            int size;
            bool persist;
            this.GetInfo(guid, out name, out size, out persist);
            return name;
        }

        public int GetSize(Guid guid) {
            string name;
            int size;
            bool persist;
            this.GetInfo(guid, out name, out size, out persist);
            return size;
        }

        /// <summary>
        /// File.Move throws if newpath already exists, whereas the copy fallback overwrites it.
        /// </summary>
        public virtual void MoveTo(Guid fileguid, string newpath){
            if (!SupportFS) {
                CopyTo(fileguid, newpath);
            }
            else {
                string path = GetFSPath(fileguid); 
                File.Move(path, newpath);
            }
        }

        /// <summary>
        /// Both branches overwrite an existing target: FileMode.Create in the stream branch, and
        /// overwrite=true in File.Copy.
        /// </summary>
        public virtual void CopyTo(Guid fileguid, string newpath) {
            if (newpath == null) throw new ArgumentNullException("newpath");
            if (!SupportFS) {
                using (Stream stream = this.OpenStream(fileguid)) {
                    using (Stream fs = new FileStream(newpath, FileMode.Create, FileAccess.Write)) {
                        byte[] buff = new byte[65536];
                        while (true) {
                            int len;
                            try {
                                len = stream.Read(buff, 0, buff.Length);
                            }
                            catch (EndOfStreamException) {
                                break;
                            }
                            if (len <= 0) {
                                break;
                            }
                            fs.Write(buff, 0, len);
                        }
                    }
                    Util.FixIOBug(newpath);
                }
            }
            else {
                string path = GetFSPath(fileguid);
                File.Copy(path, newpath, true);
            }
        }

        /// <summary>
        /// Minimal IAjaxUploader used when no uploader is supplied. It only provides a temp
        /// directory, and asking it for a provider throws.
        /// </summary>
        private sealed class SecurityUploader : IAjaxUploader {

            HttpContext _context;

            #region IAjaxUploader Members

            string IAjaxUploader.GetTempDirectory() {
                return _tempdir;
            }

            /// <summary>
            /// Default relative virtual directory, later mapped through Server.MapPath by the
            /// file-system provider.
            /// </summary>
            string _tempdir = "~/UploaderTemp";

            public void LoadUploaderSecurity(UploaderSecurity setting, HttpContext context) {
                _context = context;
                // A null TempDirectory in the security settings keeps the default.
                if (setting.TempDirectory != null) {
                    _tempdir = setting.TempDirectory;
                }
            }

            public UploaderProvider GetUploaderProvider() {
                throw new NotSupportedException();
            }
            #endregion
        }
    }



    /// <summary>
    /// Stores each upload as a single file named prefix + GUID + "." + original name + ".resx", for
    /// example "uploading.&lt;guid&gt;.photo.jpg.resx". Persist, UnPersist and Rename only rename
    /// that file.
    /// </summary>
    public class UploaderFileSystemProvider : UploaderProvider, IUploaderRenameProvider {

        /// <summary>
        /// "uploading." and "persisted." are both 10 characters long, so removing PREFIXLENGTH
        /// characters strips either prefix.
        /// </summary>
        public const int PREFIXLENGTH = 10;
        public const string UPLOAD_PREFIX = "uploading.";
        public const string PERSIST_PREFIX = "persisted.";

        private IAjaxUploader _uploader;
        private HttpContext _context;

        public override void Init(IAjaxUploader uploader, HttpContext context) {
            _uploader = uploader;
            _context = context;
        }

        /// <summary>
        /// A physical path is used as it is; anything else is mapped against the current request
        /// with Server.MapPath.
        /// </summary>
        internal string GetTempDirectory() {
            string dir = _uploader.GetTempDirectory();
            string path;
            if (Util.IsPhysicalPath(dir)) path = dir;
            else path = _context.Server.MapPath(dir);
            return path;
        }

        internal string GetTempPath(Guid guid, string filename) {
            // Path.GetFileName drops any directory part of the supplied name, so the file is
            // created directly in the temp directory.
            string n = UPLOAD_PREFIX + guid + "." + Path.GetFileName(filename) + ".resx";
            string path = GetTempDirectory();
            if (!Directory.Exists(path)) Directory.CreateDirectory(path);
            return Path.Combine(path, n);
        }


        /// <summary>
        /// FileMode.CreateNew throws an IOException if a file with the same GUID and name already
        /// exists, so Save never overwrites.
        /// </summary>
        public override void Save(Guid guid, string filename, Stream inputStream) {
            string path = GetTempPath(guid, filename);
            byte[] buff = new byte[65536];
            using (FileStream fs = new FileStream(path, FileMode.CreateNew, FileAccess.Write)) {
                while (true) {
                    int len;
                    try {
                        len = inputStream.Read(buff, 0, buff.Length);
                    }
                    catch (EndOfStreamException) {
                        break;
                    }
                    if (len <= 0) {
                        break;
                    }
                    fs.Write(buff, 0, len);
                }
            }
            Util.WaitForFS(UploaderFSAction.Common);
            Util.FixIOBug(path);
        }

        /// <summary>
        /// The temp file is moved rather than copied, so temppath no longer exists afterwards.
        /// </summary>
        public override void Save(Guid guid, string filename, string temppath) {
            string path = GetTempPath(guid, filename);
            File.Move(temppath, path);
            Util.WaitForFS(UploaderFSAction.Common);
            Util.FixIOBug(path);
        }

        /// <summary>
        /// A missing file returns silently. A file shorter than length is measured again, and after
        /// PREFIXLENGTH+1 retries (12 reads in all) it throws. Only a longer file is truncated.
        /// </summary>
        public override void TrimToLength(Guid guid, long length) {
            if (length < 0) throw new Exception("Target length is smaller then zero");
            string path = GetFSPath(guid);
            if (path == null) return;
            int c = 0;
            while (true) {
                FileInfo info = new FileInfo(path);
                long a = info.Length;
                if (a == length) return;
                if (a < length) {
                    if (c > UploaderFileSystemProvider.PREFIXLENGTH) throw new Exception("Target length is bigger then file size!");
                    c++;
                    continue;
                }
                break;
            }
            using (FileStream fs = new FileStream(path, FileMode.Open, FileAccess.Write)) {
                fs.SetLength(length);
            }
            Util.WaitForFS(UploaderFSAction.Common);
            Util.FixIOBug(path);
        }

        /// <summary>
        /// Appends to the file already stored for the GUID. If none exists it returns without
        /// reading the input stream.
        /// </summary>
        public override void AppendData(Guid guid, string filename, Stream inputStream) {
            string path = GetFSPath(guid);
            if (path == null) return;
            byte[] buff = new byte[65536];
            using (FileStream fs = new FileStream(path, FileMode.Append, FileAccess.Write)) {
                while (true) {
                    int len;
                    try {
                        len = inputStream.Read(buff, 0, buff.Length);
                    }
                    catch (EndOfStreamException) {
                        break;
                    }
                    if (len <= 0) {
                        break;
                    }
                    fs.Write(buff, 0, len);
                }
            }
            Util.WaitForFS(UploaderFSAction.Common);
            Util.FixIOBug(path);
        }

        public override bool SupportFS { get { return true; } }

        /// <summary>
        /// The pattern "*.&lt;guid&gt;.*.resx" matches either state prefix and any original name.
        /// The first match is returned, or null when the directory or the file is missing.
        /// </summary>
        public override string GetFSPath(Guid guid) {
            string path = GetTempDirectory();

            if (!Directory.Exists(path)) return null;
            string fs = "*." + guid + ".*.resx";
            foreach (string dir in Directory.GetFiles(path, fs)) {
                return dir;
            }
            return null;
        }

        public override bool GetInfo(Guid guid, out string filename, out int filesize, out bool persist) {
            string path = GetFSPath(guid);
            if (path != null) {
                filename = Path.GetFileNameWithoutExtension(path);
                persist = filename.StartsWith(PERSIST_PREFIX);
                // Strips the prefix (10 characters), the GUID (36 characters in its default
                // format) and a dot, 47 in all. For example, "uploading.<guid>.photo.jpg" becomes
                // "photo.jpg"; ".resx" was already removed.
                filename = filename.Remove(0, PREFIXLENGTH + guid.ToString().Length + 1);
                filesize = (int)(new FileInfo(path).Length);
                return true;
            }
            else {
                filename = null;
                filesize = 0;
                persist = false;
                return false;
            }
        }

        #region IUploaderRenameProvider Members

        /// <summary>
        /// Keeps the current state prefix and the ".resx" suffix, reduces newname to its file-name
        /// part, does nothing when the name is unchanged, and throws when the file is missing.
        /// </summary>
        public void Rename(Guid guid, string newname) {
            string path = GetFSPath(guid);
            if (path == null) throw new Exception("Rename : file not exists!");
            newname = Path.GetFileName(newname);
            string filename = Path.GetFileNameWithoutExtension(path);
            bool isp = filename.StartsWith(PERSIST_PREFIX);
            filename = filename.Remove(0, PREFIXLENGTH + guid.ToString().Length + 1);
            if (filename == newname) return;
            string n = (isp ? PERSIST_PREFIX : UPLOAD_PREFIX) + guid + "." + newname + ".resx";
            string newpath = Path.Combine(Path.GetDirectoryName(path), n);
            File.Move(path, newpath);
        }

        #endregion

        /// <summary>
        /// A missing file is ignored.
        /// </summary>
        public override void Delete(Guid guid) {
            string path = GetFSPath(guid);
            if (path != null) File.Delete(path);
        }

        //For persist.

        public override void Persist(Guid guid) {
            // An already persisted file is left alone, and a missing file throws. Otherwise the
            // file is renamed to carry the "persisted." prefix.
            string dir = GetTempDirectory();
            string oldp = GetFSPath(guid);
            if (oldp != null) {
                string filename = Path.GetFileNameWithoutExtension(oldp);
                if (filename.StartsWith(PERSIST_PREFIX)) return;
                filename = filename.Remove(0, PREFIXLENGTH + guid.ToString().Length + 1);
                string newp = Path.Combine(dir, PERSIST_PREFIX + guid + "." + filename + ".resx");
                File.Move(oldp, newp);
                Util.WaitForFS(UploaderFSAction.Perist);
                Util.FixIOBug(newp);
            }
            else {
                throw new Exception("File does not exist : " + guid);
            }
        }

        /// <summary>
        /// The reverse of Persist, but it stays silent when the file is missing or not persisted.
        /// </summary>
        public override void UnPersist(Guid guid) {
            string dir = GetTempDirectory();
            string oldp = GetFSPath(guid);
            if (oldp != null) {
                string filename = Path.GetFileNameWithoutExtension(oldp);
                if (filename.StartsWith(PERSIST_PREFIX)) {
                    filename = filename.Remove(0, PREFIXLENGTH + guid.ToString().Length + 1);
                    string newp = Path.Combine(dir, UPLOAD_PREFIX + guid + "." + filename + ".resx");
                    File.Move(oldp, newp);
                }
            }
        }

        /// <summary>
        /// FileStream with FileAccess.Read defaults to FileShare.Read; the caller must dispose the
        /// stream.
        /// </summary>
        public override Stream OpenStream(Guid guid) {
            string path = GetFSPath(guid);
            if (path == null) throw new Exception("File not found");
            return new FileStream(path, FileMode.Open, FileAccess.Read);
        }

        /// <summary>
        /// Reached through InternalMaintain's 10-second throttle, and DeleteExipredFiles adds its
        /// own 5-minute throttle.
        /// </summary>
        public override void Maintain() {
            DeleteExipredFiles(GetTempDirectory());
        }

        /// <summary>
        /// Cleanup runs at most every 5 minutes, and it deletes files whose last write is more than
        /// 360 minutes old, persisted or not.
        /// </summary>
        private static int DELETE_FILES_INTERVAL_MINUTES = 5;
        private static int DELETE_FILES_EXPIRED_MINUTES = 360;
        private static DateTime _delete_Time;
        internal static void DeleteExipredFiles(string dir) {
            // Double-checked timing: a cheap test runs outside the lock, and the same test runs
            // again inside it, so concurrent callers that pass the first test do not both scan.
            if ((DateTime.Now - _delete_Time).TotalMinutes < DELETE_FILES_INTERVAL_MINUTES) return;
            lock (typeof(UploadModule)) {
                if ((DateTime.Now - _delete_Time).TotalMinutes < DELETE_FILES_INTERVAL_MINUTES) return;
                _delete_Time = DateTime.Now;
                if (Directory.Exists(dir)) {
                    // Only ".resx" files are considered, so other files in the directory are left
                    // untouched.
                    string[] files = Directory.GetFiles(dir, "*.resx");
                    foreach (string file in files) {
                        TimeSpan sp = DateTime.Now - File.GetLastWriteTime(file);
                        if (sp.TotalMinutes > DELETE_FILES_EXPIRED_MINUTES) {
                            try {
                                // Failed deletes, such as a file that is in use, are swallowed so
                                // the loop continues; the next scan tries those files again.
                                File.Delete(file);
                            }
                            catch (Exception) { }
                        }
                    }
                }
            }
        }
    }

    /// <summary>
    /// Default provider used when the app setting is empty; it behaves exactly like
    /// UploaderFileSystemProvider.
    /// </summary>
    internal class BuildinProvider : UploaderFileSystemProvider { }
}
