using System;
using System.Collections;
using System.Globalization;
using System.Reflection;

namespace RTE
{
	/// <summary>
	/// One item of the file-browser configuration (ConfigFile): the defaults (no category), a
	/// category's defaults (no StorageId) or one storage of a category, with its rights and limits.
	/// A &lt;security name="X"&gt;value&lt;/security&gt; node sets the field X.
	/// </summary>
	public class ConfigSecurity
	{
		public string Category;
		public string StorageId;
		public string StorageName;
		/// <summary>App path of the storage folder, "~/..." or "/...".</summary>
		public string StoragePath;
		public bool AllowAccess = true;
		/// <summary>File extensions such as "*.jpg,*.png"; empty allows every file.</summary>
		public string Extensions = "";
		public string MimeTypes = "";
		public string LargeImageMode;
		public bool AllowUpload;
		public bool AllowCopyFile;
		public bool AllowMoveFile;
		public bool AllowRenameFile;
		public bool AllowDeleteFile;
		public bool AllowOverride;
		public bool AllowCreateFolder;
		public bool AllowCopyFolder;
		public bool AllowMoveFolder;
		public bool AllowRenameFolder;
		public bool AllowDeleteFolder;
		/// <summary>Limits in bytes and pixels; 0 means no limit.</summary>
		public long MaxFileSize;
		public long MaxFolderSize;
		public int MaxImageWidth;
		public int MaxImageHeight;
		public ArrayList Watermarks = new ArrayList();

		public ConfigSecurity()
		{
		}

		/// <summary>
		/// The watermark list is copied, the watermarks themselves are shared.
		/// </summary>
		public ConfigSecurity Clone()
		{
			ConfigSecurity rtn = (ConfigSecurity)MemberwiseClone();
			rtn.Watermarks = new ArrayList(Watermarks);
			return rtn;
		}

		/// <summary>
		/// Finds the field called name (case ignored), parses innerText into its type once into val,
		/// and returns the setter that assigns it to an item. Category, StorageId and the watermark
		/// list are set by the file's structure, not by name.
		/// </summary>
		internal static ConfigSecuritySetter GetSetter(string name, string innerText, out object val)
		{
			FieldInfo field = Util.IsNullOrEmpty(name) ? null : typeof(ConfigSecurity).GetField(name, BindingFlags.Public | BindingFlags.Instance | BindingFlags.IgnoreCase);
			if (field == null || field.Name == "Category" || field.Name == "StorageId" || field.Name == "Watermarks")
				throw new Exception("Invalid security name '" + name + "'");
			try
			{
				val = Convert.ChangeType(innerText.Trim(), field.FieldType, CultureInfo.InvariantCulture);
			}
			catch (FormatException)
			{
				throw new Exception("Invalid value '" + innerText + "' for security '" + name + "'");
			}
			return delegate(ConfigSecurity item, object value) { field.SetValue(item, value); };
		}
	}
}
