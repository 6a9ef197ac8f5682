/*
 * Provider contracts for upload and attachment handling, plus a script source choice. Providers
 * receive an opaque object cookie or a Guid and return streams, sizes and names. ICustomClientType
 * gets and sets named custom values together with their types.
 */
namespace RTE
{
    using System;
    using System.Collections;
    using System.IO;
    using System.Runtime.CompilerServices;

    /// <summary>
    /// File size here is long, while IAttachmentProvider reports it as int.
    /// </summary>
    public interface IUploadFileProvider
    {
        void FireEvent(UploadImageEventArgs args);
        long GetFileSize(object cookie);
        Stream OpenStream(object cookie);
    }

    public interface IUploaderRenameProvider
    {
        void Rename(Guid guid, string newname);
    }

    internal interface ICustomClientType
    {
        Type GetCustomType(string name);
        Hashtable GetCustomValues();
        void SetCustomValue(string name, object value);
    }

    public interface IAjaxUploader
    {
        string GetTempDirectory();
        UploaderProvider GetUploaderProvider();
    }

    /// <summary>
    /// OpenQuery returns the cookie that the other members take, and CloseQuery takes that cookie
    /// back.
    /// </summary>
    public interface IAttachmentProvider
    {
        void CloseQuery(object cookie);
        void DeleteFile(Guid guid, object cookie);
        bool FileExists(Guid guid, object cookie);
        string GetFileName(Guid guid, object cookie);
        int GetFileSize(Guid guid, object cookie);
        string HasTempPath(Guid guid, object cookie);
        object OpenQuery(Guid guid);
        Stream OpenFileStream(Guid guid, object cookie);
    }

    public enum MvcUploaderScriptSource
    {
        ScriptFile,
        EmbedCode,
        None
    }
}
