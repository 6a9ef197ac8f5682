/*
 * Serves an editor's file browser from folders on the web server's disk. Init records, per storage
 * ID, the area's web path and its physical root, and the zone lookups throw "Invalid zone" for any
 * ID it did not record. A folder ID holds a physical path ending in a separator. Most operations
 * append a name to that path, pass the result through CheckZonePath so it stays under the root,
 * then act with System.IO. Moves and copies onto an existing file keep a ".moving" backup until
 * the new file is in place.
 */
using System;
using System.IO;
using System.Collections;
using System.Web;

namespace RTE
{
	public class EditorWebFileProvider : RTE.EditorFileProvider
	{
		private Hashtable _zonetoweb = new Hashtable();
		/// <summary>
		/// Maps a storage ID to its physical root, always stored with exactly one trailing
		/// separator, which CheckZonePath and GetUrlPath depend on.
		/// </summary>
		private Hashtable _zonetophy = new Hashtable();
		private HttpContext _context;
		public override void Init(HttpContext context, ConfigSecurity security)
		{
			_context = context;

			string zoneid = security.StorageId;
			string zonepath=Utility.MapAppPathToRoot(security.StoragePath);

			string phypath = _context.Server.MapPath(zonepath);
			phypath = phypath.TrimEnd(new char[]{Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar}) + Path.DirectorySeparatorChar;

			_zonetoweb[zoneid] = zonepath;
			_zonetophy[zoneid] = phypath;
		}

		private string GetZoneWebPath(string zoneid)
		{
			string path = (string)_zonetoweb[zoneid];
			if(path == null)
				throw new Exception("Invalid zone");

			return path;
		}

		private string GetZonePhyPath(string zoneid)
		{
			string path = (string)_zonetophy[zoneid];
			if(path == null)
				throw new Exception("Invalid zone");

			return path;
		}

		/// <summary>
		/// Rejects any path whose normalised form does not start with the area's physical root, so
		/// names with ".." cannot leave it. The comparison is case-sensitive. The original, unnormalised
		/// path is returned.
		/// </summary>
		private string CheckZonePath(FolderID folderid, string path)
		{
			string root = Path.GetFullPath(GetZonePhyPath(folderid.ZoneID));
			string full = Path.GetFullPath(path);
			if(!full.StartsWith(root, StringComparison.Ordinal))
				throw new Exception("Invalid path");
			return path;
		}

		public override string GetUrlPrefix(RTE.Storage zone)
		{
			return GetZoneWebPath(zone.ID).TrimEnd(new char[]{Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar});
		}

		public override long CalcStorageSize(Storage zone)
		{
			string folder = GetZonePhyPath(zone.ID);
			return CalcDirectorySize(folder);
		}

		/// <summary>
		/// Sums the length of every file below the folder, recursing into subfolders, the cache
		/// folder included. A file or folder that cannot be read counts as zero rather than failing
		/// the whole sum.
		/// </summary>
		private static long CalcDirectorySize(string path)
		{
			long size = 0;

			try
			{
				string[] files = Directory.GetFiles(path);
				foreach(string file in files)
				{
					try
					{
						size += new FileInfo(file).Length;
					}
					catch{}
				}
			}catch{}

			try
			{
				string[] folders = Directory.GetDirectories(path);
				foreach(string folder in folders)
				{
					size += CalcDirectorySize(folder);
				}
			}catch{}

			return size;
		}
		//--- public ---
		public override FolderID GetRootId(RTE.Storage zone)
		{
			return new FolderID(zone.ID, GetZonePhyPath(zone.ID), zone.Category, zone.Extensions);
		}

		public override string GetUrlPath(FolderID folderid)
		{
			string prefix = GetZonePhyPath(folderid.ZoneID);
			return folderid.Value.Remove(0, prefix.Length-1).Replace('\\', '/');
		}

		public override FolderID GetParentId(FolderID folderid)
		{
			string prefix = GetZonePhyPath(folderid.ZoneID);
			string target = folderid.Value.TrimEnd(new char[]{Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar});
			int slashindex = target.LastIndexOfAny(new char[]{Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar});
			target = target.Substring(0, slashindex+1);
			if(target.IndexOf(prefix) == -1)
				return null;
			return new FolderID(folderid.ZoneID, target, folderid.Category, folderid.Extensions);
		}

		public override FolderID HasFolder(FolderID folderid, string foldername)
		{
			// Path.Combine is used here, so folderid.Value need not end in a separator. The
			// returned ID is given exactly one trailing separator.
			string fullpath = CheckZonePath(folderid, Path.Combine(folderid.Value, foldername));
			if(Directory.Exists(fullpath))
				return new FolderID(folderid.ZoneID, fullpath.TrimEnd(new char[]{Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar}) + Path.DirectorySeparatorChar, folderid.Category, folderid.Extensions);
			else
				return null;
		}

		public override PathItem[] GetFolders(FolderID folderid, GetItemOption option)
		{
			if(! Directory.Exists(folderid.Value))
				return new PathItem[0];

			string[] fullnames = SafeGetDirectories(folderid.Value);
			ArrayList alItems = new ArrayList();
			foreach(string fullname in fullnames)
			{
				PathItem item = GetFolderItem(fullname, folderid.Filter, option);

				if(IsHiddenItem(item))
					continue;

				alItems.Add(item);
			}

			return (PathItem[])alItems.ToArray(typeof(PathItem));
		}

		public override PathItem[] GetFiles(FolderID folderid, GetItemOption option)
		{
			if(! Directory.Exists(folderid.Value))
				return new PathItem[0];

			// The names come from the folder's filter rather than a plain directory listing, so
			// the filter decides which files appear.
			IList fullnames = folderid.Filter.GetFiles(folderid.Value);

			ArrayList alItems = new ArrayList();
			foreach(string fullname in fullnames)
			{
				PathItem item = GetFileItem(option, fullname);
				if(IsHiddenItem(item))
					continue;

				alItems.Add(item);
			}

			return (PathItem[])alItems.ToArray(typeof(PathItem));
		}

		public override PathItem GetItem(FolderID folderid, GetItemOption option, string name)
		{
			// ".." is refused before any path is built, and other names are still bounded by
			// CheckZonePath. Because name is appended directly, folderid.Value must end in a
			// separator. Folders are tried before files.
			if(name == "..")
				return null;

			string fullname = CheckZonePath(folderid, folderid.Value + name);
			if(Directory.Exists(fullname))
				return GetFolderItem(fullname, folderid.Filter, option);
			else if(File.Exists(fullname))
				return GetFileItem(option, fullname);
			else
				return null;
		}

		/// <summary>
		/// Size is the file length when requested and -1 when only the time is. With neither option
		/// no FileInfo is made, and Size and Time keep PathItem's own values.
		/// </summary>
		private static PathItem GetFileItem(GetItemOption option, string fullname)
		{
			PathItem item = new PathItem();
			item.IsFolder = false;
			item.Name = Path.GetFileName(fullname);

			FileInfo fi = null;
			if(option.GetSize || option.GetTime)
			{
				fi = new FileInfo(fullname);

				if(option.GetSize)
					item.Size = fi.Length;
				else
					item.Size = -1;

				if(option.GetTime)
					item.Time = GetItemOption.CalcTime(fi.LastWriteTime);
			}
					
			return item;
		}

		/// <summary>
		/// A folder's Size counts direct entries, not bytes: files plus subfolders, leaving out a
		/// subfolder named exactly CACHE_FOLDER_NAME. Three files and two subfolders, one being the
		/// cache folder, give 4. An error part way keeps the count reached so far.
		/// </summary>
		private static PathItem GetFolderItem(string fullname, FileFilter filter, GetItemOption option)
		{
			PathItem item = new PathItem();
			item.IsFolder = true;
			item.Name = Path.GetFileName(fullname);
			item.Size = -1;
			if(option.GetSize)
			{
				try
				{
					item.Size = Directory.GetFiles(fullname).Length;

					string[] subfolders = SafeGetDirectories(fullname);
					foreach(string subfolder in subfolders)
					{
						// skip the cache folder
						if(subfolder.EndsWith(RTE.EditorFileManager.CACHE_FOLDER_NAME))
						{
							// EndsWith is only a quick filter; the exact name check keeps a folder
							// whose name merely ends with the cache name in the count.
							string name = Path.GetFileName(subfolder);
							if(name == RTE.EditorFileManager.CACHE_FOLDER_NAME)
								continue;
						}

						item.Size++;
					}
				}
				catch{}
			}

			return item;
		}
		//--- end ---
		//--- modify ---
		public override byte[] LoadFile(FolderID folderid, string filename)
		{
			string path = CheckZonePath(folderid, folderid.Value + filename);
			if(!File.Exists(path))
				throw new Exception(filename + " does not exist");

			using(FileStream fs = new FileStream(path, FileMode.Open, FileAccess.Read, FileShare.Read, 65536))
			{
				byte[] data = new byte[fs.Length];
				fs.Read(data, 0, data.Length);

				return data;
			}
		}

		public override void CreateFile(FolderID folderid, string filename, Stream stream)
		{
			// A folder with this name is refused. An existing file is overwritten, since
			// FileMode.Create truncates it, and a missing current folder is created first.
			string name = CheckZonePath(folderid, folderid.Value + filename);
			if(Directory.Exists(name))
				throw new Exception(filename + " is a folder");

			if(! Directory.Exists(folderid.Value))
				Directory.CreateDirectory(folderid.Value);

			byte[] buf = new byte[4096];
			using(FileStream fs = new FileStream(name, FileMode.Create, FileAccess.Write, FileShare.None, 65536))
			{
				// Copies in 4096-byte chunks until Read returns 0. The input stream is left open
				// for the caller.
				while(true)
				{
					int c = stream.Read(buf, 0, buf.Length);
					if(c == 0)
						break;
					fs.Write(buf, 0, c);
				}
			}
		}

		public override void CreateFolder(FolderID folderid, string filename)
		{
			string name = CheckZonePath(folderid, folderid.Value + filename);
			if(File.Exists(name))
				throw new Exception(filename + " is a file");

			// Since the file case was excluded above, a non-null item here means the folder
			// already exists, so the call does nothing.
			if(GetItem(folderid, GetItemOption.None, filename) != null)
				return;

			Directory.CreateDirectory(name);
		}		

		public override void DeleteFile(FolderID folderid, string filename)
		{
			string name = CheckZonePath(folderid, folderid.Value + filename);
			if(File.Exists(name))
				File.Delete(name);
		}

		public override void DeleteFolder(FolderID folderid, string filename)
		{
			string name = CheckZonePath(folderid, folderid.Value + filename);
			if(Directory.Exists(name))
				Directory.Delete(name, true);
		}

		public override void ChangeFileName(FolderID folderid, string filename, string newname)
		{
			string src = CheckZonePath(folderid, folderid.Value + filename);
			string dst = CheckZonePath(folderid, folderid.Value + newname);
			File_Move(src, dst);
		}

		public override void ChangeFolderName(FolderID folderid, string filename, string newname)
		{
			string src = CheckZonePath(folderid, folderid.Value + filename);
			string dst = CheckZonePath(folderid, folderid.Value + newname);
			Directory_Move(src, dst, folderid.Filter);
		}

		public override void MoveFile(FolderID folderid, FolderID targetid, string filename)
		{
			string src = CheckZonePath(folderid, folderid.Value + filename);
			// The destination is checked against the target ID's own area, which may differ from
			// the source's.
			string dst = CheckZonePath(targetid, targetid.Value + filename);
			File_Move(src, dst);
		}

		public override void MoveFolder(FolderID folderid, FolderID targetid, string filename)
		{
			string src = CheckZonePath(folderid, folderid.Value + filename);
			string dst = CheckZonePath(targetid, targetid.Value + filename);
			Directory_Move(src, dst, folderid.Filter);
		}

		public override void CopyFile(FolderID folderid, FolderID targetid, string filename)
		{
			string src = CheckZonePath(folderid, folderid.Value + filename);
			string dst = CheckZonePath(targetid, targetid.Value + filename);
			File_Copy(src, dst);
		}

		public override void CopyFolder(FolderID folderid, FolderID targetid, string filename)
		{
			string src = CheckZonePath(folderid, folderid.Value + filename);
			string dst = CheckZonePath(targetid, targetid.Value + filename);
			Directory_Copy(src, dst, folderid.Filter);
		}

		private static void Directory_Copy(string src, string dst, FileFilter filter)
		{
			Directory_Copy(src, dst, filter, Path.GetFullPath(dst).TrimEnd(new char[]{Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar}));
		}

		private static void Directory_Copy(string src, string dst, FileFilter filter, string root)
		{
			if(!Directory.Exists(dst))
				Directory.CreateDirectory(dst);

			string f, name, path;
			string[] files = Directory.GetFiles(src);
			foreach(string file in files)
			{
				f = file;
				name = Path.GetFileName(f);
				path = Path.Combine(dst, name);
				File_Copy(f, path);
			}

			string[] dirs = SafeGetDirectories(src);
			foreach(string dir in dirs)
			{
				f = dir;
				// the target folder itself is never copied into itself
				if(string.Compare(Path.GetFullPath(f).TrimEnd(new char[]{Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar}), root, StringComparison.Ordinal) == 0)
					continue;
				name = Path.GetFileName(f);
				path = Path.Combine(dst, name);
				Directory_Copy(f, path, filter, root);
			}
		}

		/// <summary>
		/// A missing source is ignored. An existing destination is first renamed to name+".moving".
		/// If the copy fails, it is renamed back and the error rethrown. It is deleted only after
		/// the copy succeeds. If a ".moving" file already exists, the first File.Move throws.
		/// </summary>
		private static void File_Copy(string src, string dst)
		{
			if(!File.Exists(src))
				return;

			if(!File.Exists(dst))
			{
				File.Copy(src, dst);
			}
			else
			{
				File.Move(dst, dst+".moving");
				try
				{
					File.Copy(src, dst);
				}
				catch
				{
					File.Move(dst+".moving", dst);
					throw;
				}
				File.Delete(dst+".moving");
			}
		}

		/// <summary>
		/// If the destination is absent, the folder moves in one step. Otherwise the two are
		/// merged: files replace same-named ones, subfolders merge recursively, and the source is
		/// removed with a non-recursive Delete, which throws if anything remains in it.
		/// </summary>
		private static void Directory_Move(string src, string dst, FileFilter filter)
		{
			if(!Directory.Exists(dst))
			{
				Directory.Move(src, dst);
			}
			else
			{
				string f, name, path;
				string[] files = Directory.GetFiles(src);
				foreach(string file in files)
				{
					f = file;
					name = Path.GetFileName(f);
					path = Path.Combine(dst, name);
					File_Move(f, path);
				}

				string[] dirs = SafeGetDirectories(src);
				foreach(string dir in dirs)
				{
					f = dir;
					name = Path.GetFileName(f);
					path = Path.Combine(dst, name);
					Directory_Move(f, path, filter);
				}

				Directory.Delete(src);
			}
		}

		/// <summary>
		/// Uses the same backup steps as File_Copy, but the source is moved rather than copied.
		/// </summary>
		private static void File_Move(string src, string dst)
		{
			if(!File.Exists(src))
				return;

			if(!File.Exists(dst))
			{
				File.Move(src, dst);
			}
			else
			{
				File.Move(dst, dst+".moving");
				try
				{
					File.Move(src, dst);
				}
				catch
				{
					File.Move(dst+".moving", dst);
					throw;
				}
				File.Delete(dst+".moving");
			}
		}

		/// <summary>
		/// Returns an empty array both for a missing folder and for any listing error.
		/// </summary>
		private static string[] SafeGetDirectories(string folder)
		{
			if(!Directory.Exists(folder))
				return new string[0];

			try
			{
				return Directory.GetDirectories(folder);
			}
			catch
			{
			}
			return new string[0];
		}
		
	}
}
