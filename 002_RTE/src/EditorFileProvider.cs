/*
 * Wraps the file browser's storage operations in a manager that checks every name and, for each
 * change, the matching Allow flag before calling the provider. EditorFileManager fills its Storage
 * from a ConfigSecurity when constructed and turns a path such as "/a/b/" into a FolderID by
 * walking from the provider's root through HasFolder, one name at a time. FolderID carries the
 * zone id, the provider's own value for the folder and an extension filter built on first use.
 */
using System;
using System.IO;
using System.Web;

namespace RTE
{
	/// <summary>
	/// A folder of a storage: the storage (zone) id and the provider's value for the folder (for
	/// EditorWebFileProvider the physical path, ending in a separator).
	/// </summary>
	public class FolderID
	{
		private string _zoneid, _value, _category, _extensions;
		/// <summary>
		/// Built by Filter on first use and then reused.
		/// </summary>
		private FileFilter _filter;

		public FolderID(string zoneId, string value, string category, string extensions)
		{
			_zoneid = zoneId;
			_value = value;
			_category = category;
			_extensions = extensions;
		}

		public string ZoneID { get { return _zoneid; } }
		public string Value { get { return _value; } }
		public string Category { get { return _category; } }
		public string Extensions { get { return _extensions; } }

		/// <summary>
		/// The files listed in the folder: those matching Extensions, or all when it is empty.
		/// </summary>
		public FileFilter Filter
		{
			get
			{
				if (_filter == null)
					_filter = Util.IsNullOrEmpty(_extensions) ? FileFilter.All : FileFilter.GetFilter(_extensions);
				return _filter;
			}
		}
	}

	/// <summary>
	/// The file-browser's access to a storage; EditorWebFileProvider works on a folder of the site.
	/// </summary>
	public abstract class EditorFileProvider
	{
		/// <summary>
		/// EditorFileManager calls this once in its constructor, before any other member.
		/// </summary>
		public abstract void Init(HttpContext context, ConfigSecurity security);
		public abstract string GetUrlPrefix(Storage zone);
		public abstract long CalcStorageSize(Storage zone);
		public abstract FolderID GetRootId(Storage zone);
		public abstract string GetUrlPath(FolderID folderid);
		public abstract FolderID GetParentId(FolderID folderid);
		public abstract FolderID HasFolder(FolderID folderid, string foldername);
		public abstract PathItem[] GetFolders(FolderID folderid, GetItemOption option);
		public abstract PathItem[] GetFiles(FolderID folderid, GetItemOption option);
		public abstract PathItem GetItem(FolderID folderid, GetItemOption option, string name);
		public abstract byte[] LoadFile(FolderID folderid, string filename);
		public abstract void CreateFile(FolderID folderid, string filename, Stream stream);
		public abstract void CreateFolder(FolderID folderid, string filename);
		public abstract void DeleteFile(FolderID folderid, string filename);
		public abstract void DeleteFolder(FolderID folderid, string filename);
		public abstract void ChangeFileName(FolderID folderid, string filename, string newname);
		public abstract void ChangeFolderName(FolderID folderid, string filename, string newname);
		public abstract void MoveFile(FolderID folderid, FolderID targetid, string filename);
		public abstract void MoveFolder(FolderID folderid, FolderID targetid, string filename);
		public abstract void CopyFile(FolderID folderid, FolderID targetid, string filename);
		public abstract void CopyFolder(FolderID folderid, FolderID targetid, string filename);

		/// <summary>
		/// Items left out of listings: the thumbnail cache folder.
		/// </summary>
		protected virtual bool IsHiddenItem(PathItem item)
		{
			// Only folders match, so a file with the cache folder's name is still listed.
			return item.IsFolder && item.Name == EditorFileManager.CACHE_FOLDER_NAME;
		}
	}

	/// <summary>
	/// The file browser's operations on one storage, each allowed only when the storage's
	/// ConfigSecurity grants it. Folders are given as paths inside the storage ("/", "/a/b/").
	/// </summary>
	public class EditorFileManager
	{
		/// <summary>Name of the thumbnail cache folder inside a storage folder.</summary>
		public const string CACHE_FOLDER_NAME = "_thumbnails";

		private EditorFileProvider _provider;
		/// <summary>
		/// Filled from the ConfigSecurity in the constructor.
		/// </summary>
		private Storage _storage = new Storage();

		public EditorFileManager(HttpContext context, ConfigSecurity security, EditorFileProvider provider)
		{
			// Refused before the provider is touched; a null StorageId is refused as well.
			if (!security.AllowAccess || security.StorageId == null)
				throw new Exception("Access denied");
			_provider = provider;
			// Order matters: the provider is initialised and the storage loaded before
			// GetUrlPrefix reads it.
			_provider.Init(context, security);
			_storage.LoadFrom(security);
			_storage.Category = security.Category;
			_storage.UrlPrefix = _provider.GetUrlPrefix(_storage);
		}

		public Storage Storage { get { return _storage; } }

		public FolderID GetFolder(string path)
		{
			FolderID id = _provider.GetRootId(_storage);
			// Example: "/a/b/" splits into "", "a", "b", "", and the empty parts are skipped, so
			// the walk is root, a, b; a null path gives the root. Backslashes also separate, and
			// CheckName rejects "..", so the walk only goes down from the root.
			foreach (string name in (path ?? "").Split('/', '\\'))
			{
				if (name.Length == 0) continue;
				id = _provider.HasFolder(id, CheckName(name));
				// HasFolder returns null for a missing folder, which stops the walk.
				if (id == null) throw new Exception("Folder not found: " + path);
			}
			return id;
		}

		/// <summary>Folders first, then the files the storage's extensions allow.</summary>
		public PathItem[] GetItems(string path, GetItemOption option)
		{
			FolderID id = GetFolder(path);
			PathItem[] folders = _provider.GetFolders(id, option);
			PathItem[] files = _provider.GetFiles(id, option);
			// Folders come first, then files, each in the provider's order.
			PathItem[] all = new PathItem[folders.Length + files.Length];
			folders.CopyTo(all, 0);
			files.CopyTo(all, folders.Length);
			return all;
		}

		public byte[] LoadFile(string path, string name)
		{
			return _provider.LoadFile(GetFolder(path), CheckFileName(name));
		}

		public void CreateFile(string path, string name, Stream stream)
		{
			// Reading (LoadFile, GetItems) needs no flag; each change demands its own one.
			Demand(_storage.AllowUpload, "upload files");
			FolderID id = GetFolder(path);
			CheckFileName(name);
			// Without AllowOverride any existing item of that name blocks the upload.
			if (!_storage.AllowOverride && _provider.GetItem(id, GetItemOption.None, name) != null)
				throw new Exception(name + " already exists");
			// A limit of 0 means no limit; the checks run only when the stream can report its
			// length. Example: MaxFileSize 1000 and a 1500-byte stream throws.
			if (_storage.MaxFileSize > 0 && stream.CanSeek && stream.Length > _storage.MaxFileSize)
				throw new Exception(name + " is too large");
			// Example: 900 bytes already stored, MaxFolderSize 1000 and a 200-byte stream gives
			// 1100, so the upload is refused.
			if (_storage.MaxFolderSize > 0 && stream.CanSeek && _provider.CalcStorageSize(_storage) + stream.Length > _storage.MaxFolderSize)
				throw new Exception("The storage is full");
			_provider.CreateFile(id, name, stream);
		}

		public void CreateFolder(string path, string name)
		{
			Demand(_storage.AllowCreateFolder, "create folders");
			_provider.CreateFolder(GetFolder(path), CheckName(name));
		}

		public void RenameFile(string path, string name, string newname)
		{
			Demand(_storage.AllowRenameFile, "rename files");
			_provider.ChangeFileName(GetFolder(path), CheckFileName(name), CheckFileName(newname));
		}

		public void RenameFolder(string path, string name, string newname)
		{
			Demand(_storage.AllowRenameFolder, "rename folders");
			_provider.ChangeFolderName(GetFolder(path), CheckName(name), CheckName(newname));
		}

		public void DeleteFile(string path, string name)
		{
			Demand(_storage.AllowDeleteFile, "delete files");
			_provider.DeleteFile(GetFolder(path), CheckFileName(name));
		}

		public void DeleteFolder(string path, string name)
		{
			Demand(_storage.AllowDeleteFolder, "delete folders");
			_provider.DeleteFolder(GetFolder(path), CheckName(name));
		}

		public void MoveFile(string path, string targetpath, string name)
		{
			Demand(_storage.AllowMoveFile, "move files");
			_provider.MoveFile(GetFolder(path), GetFolder(targetpath), CheckFileName(name));
		}

		public void MoveFolder(string path, string targetpath, string name)
		{
			Demand(_storage.AllowMoveFolder, "move folders");
			_provider.MoveFolder(GetFolder(path), GetFolder(targetpath), CheckName(name));
		}

		public void CopyFile(string path, string targetpath, string name)
		{
			Demand(_storage.AllowCopyFile, "copy files");
			_provider.CopyFile(GetFolder(path), GetFolder(targetpath), CheckFileName(name));
		}

		public void CopyFolder(string path, string targetpath, string name)
		{
			Demand(_storage.AllowCopyFolder, "copy folders");
			_provider.CopyFolder(GetFolder(path), GetFolder(targetpath), CheckName(name));
		}

		private static void Demand(bool allowed, string action)
		{
			// Refusal is reported as an exception whose message names the action.
			if (!allowed) throw new Exception("Not allowed to " + action);
		}

		/// <summary>A plain name: no separators, not "." or "..".</summary>
		private static string CheckName(string name)
		{
			// Rejects null or empty names, "." and "..", and any '/', '\\' or ':'; the name is
			// returned so calls can be nested.
			if (Util.IsNullOrEmpty(name) || name == "." || name == ".." || name.IndexOfAny(new char[] { '/', '\\', ':' }) != -1)
				throw new Exception("Invalid name: " + name);
			return name;
		}

		private string CheckFileName(string name)
		{
			CheckName(name);
			// Empty Extensions allow any file name; otherwise the name must match the storage's
			// filter.
			if (!Util.IsNullOrEmpty(_storage.Extensions) && !FileFilter.GetFilter(_storage.Extensions).Match(name))
				throw new Exception("File type not allowed: " + name);
			return name;
		}
	}
}
