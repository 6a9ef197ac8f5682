using System;
using System.Configuration;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using System.Web;
using System.Xml;
using System.Collections;
#if RUNTIME
using System.Web.UI;
#endif

namespace RTE
{
	#region class Utility

	internal class Utility
	{
        public static string GetAppSetting(string name)
        {
            return ConfigurationManager.AppSettings[name];
        }

		///-----------------------------------------------------------------------------
		public static string JSEncode(string str)
		{
			if (str == null)
				return "";
			lock (jsre)
				return jsre.Replace(str, new MatchEvaluator(JSEncodeReplace));
		}

		private readonly static Regex jsre = new Regex
		(
@"\\|\""|\r|\n|\'|\<|\>|\&",
			RegexOptions.IgnoreCase | RegexOptions.Compiled | RegexOptions.Singleline
		);

		///-----------------------------------------------------------------------------
		private static string JSEncodeReplace(System.Text.RegularExpressions.Match m)
		{
			int i = m.Value[0];
			// quotation mark " 34 22
			// apostrophe ' 39 27
			// ampersand & 38 26
			// less-than sign < 60 3C
			// greater-than sign > 62 3E
			// space   32 20
			const string hx = "0123456789ABCDEF";
			int n0 = i & 0xF;      // 右4位
			int n1 = (i & 0xF0) / 0x10;  // 左4位
			return @"\x" + hx[n1] + hx[n0]; // using \x instead numberic character reference in case used in JSON.
		}

		///-----------------------------------------------------------------------------
		/// <summary>
		/// Maps the path to the app root.
		/// Actually this is some functionality between Control.ResolveUrl and Page.MapPath,
		/// which maps ~/ or / path to physical root path,change Control.ResolveUrl to provide
		/// that functionality should be a better choice,but we can't effect ASP.NET internal code.
		///	so we do it here
		/// </summary>
		/// <param name="path">The path.</param>
		/// <returns></returns>
		public static string MapAppPathToRoot(string path)
		{
			if (path == null)
				throw new ArgumentNullException("path");
			if (path.StartsWith("~/"))
			{
				return HttpRuntime.AppDomainAppVirtualPath.TrimEnd('/') + path.Substring(1);
			}
			else if (path.StartsWith("/"))
			{
				return path;
			}
			else
			{
				throw new ArgumentException("invalid web path");
			}
		}

		///-----------------------------------------------------------------------------
		/// <summary>
		/// Encodes the specified string to fix a problem that us ASP.NET SgmlReader.
		/// Convert it back after SgmlReader parsed the string.
		/// </summary>
		/// <param name="str">the string you want to convert</param>
		/// <returns>string after converted</returns>
		public static string Encode(string str)
		{
			if (str == null)
				return null;
			StringBuilder sb = new StringBuilder(str);
			sb.Replace("#", "#0");
			sb.Replace("<", "#1");
			sb.Replace(">", "#2");
			sb.Replace("&", "#3");
			sb.Replace("*", "#4");
			sb.Replace("o", "#5");
			sb.Replace("O", "#6");
			sb.Replace("s", "#7");
			sb.Replace("S", "#8");
			sb.Replace("e", "#9");
			sb.Replace("E", "#a");
			return sb.ToString();
		}

		///-----------------------------------------------------------------------------
		/// <summary>
		/// Decodes the specified string, so that decode an encoded string by <c>Encode</c>
		/// </summary>
		/// <param name="str">the string you want to convert</param>
		/// <returns>string after converted</returns>
		public static string Decode(string str)
		{
			if (str == null)
				return null;
			StringBuilder sb = new StringBuilder(str);
			sb.Replace("#1", "<");
			sb.Replace("#2", ">");
			sb.Replace("#3", "&");
			sb.Replace("#4", "*");
			sb.Replace("#5", "o");
			sb.Replace("#6", "O");
			sb.Replace("#7", "s");
			sb.Replace("#8", "S");
			sb.Replace("#9", "e");
			sb.Replace("#a", "E");
			sb.Replace("#0", "#");
			return sb.ToString();
		}

		///-----------------------------------------------------------------------------
		/// <summary>
		/// ASP.NET SgmlReader didn't obey the standard XHTML rules,it will not add end tag for
		/// some empty tag even it's really required, so we use it to do essential transform.
		/// Notice : this method loose the error tolerance functionality of SgmlReader
		/// </summary>
		/// <param name="str">HTML string</param>
		/// <param name="bLineAndIndent">if set to <c>true</c> all new line and indent characters are not removed.</param>
		/// <returns></returns>
		public static string ConvertToXml(string str, bool bLineAndIndent)
		{
			string s;
			try
			{
				RTE.Tools.SgmlReader reader = new RTE.Tools.SgmlReader();
				reader.DocType = "HTML";
				reader.InputStream = new StringReader(str);
				reader.CaseFolding = RTE.Tools.CaseFolding.ToLower;
				reader.WhitespaceHandling = WhitespaceHandling.None;
				StringWriter sw = new StringWriter();
				RTE.Tools.HtmlWriter writer = new RTE.Tools.HtmlWriter(sw);
				if (bLineAndIndent)
					writer.Formatting = System.Xml.Formatting.Indented;
				else
					writer.Formatting = System.Xml.Formatting.None;
				while (!reader.EOF)
				{
					writer.WriteNode(reader, true);
				}
				writer.Close();
				s = sw.ToString();
			}
			catch (Exception)
			{
				s = str;
			}
			s = s.Replace("&amp;", "&");
			return s;
		}

		///-----------------------------------------------------------------------------
		/// <summary>
		///	Gets the editor's temp file path.
		///	check order : 
		///	1. configuration key
		///	1.1 RTE.AjaxUploader.TempDirectory
		/// </summary>
		/// <returns>editor's temp file path</returns>
		public static string GetEditorTempPath()
		{
			string tmpPath = GetAppSetting("RichTextEditorTempPath");
			if (Util.IsNullOrEmpty(tmpPath))
				tmpPath = GetAppSetting("RTE.AjaxUploader.TempDirectory");
            // for backward copatibility.
            if (Util.IsNullOrEmpty(tmpPath))
                tmpPath = GetAppSetting("CuteWebUI.AjaxUploader.TempDirectory");
            if (tmpPath != "" && tmpPath != null)
			{
				string mappedPath;
				if (Path.IsPathRooted(tmpPath))
					mappedPath = tmpPath;
				else
					mappedPath = HttpContext.Current.Server.MapPath(tmpPath);

				if (System.IO.Directory.Exists(mappedPath))
				{
					if (!CheckWritePermission(mappedPath))
						throw new ArgumentException("RichTextEditor contains an uploader control which needs a temp folder to store temp files. Your temp folder (" + mappedPath + ") is set. However you did not grant ASPNET account (or Network Service account) read/wrtie permissions to this folder!");
					return mappedPath;
				}
				else
				{
					throw new ArgumentException("RichTextEditor contains an uploader control which needs a temp folder to store temp files. Your temp folder (" + mappedPath + ") is set. However This folder doesn't exist!");
				}
			}

			if (Util.IsNullOrEmpty(tmpPath))
			{
				string mappedPath = null;

				//1.system temp folder : need high level user permission.
				try { mappedPath = System.IO.Path.GetTempPath(); }
				catch { }
				if (mappedPath != null)
				{
					if (CheckWritePermission(mappedPath))
						return mappedPath;
				}

				//2.sys folder/Temp : need high level user permission.
				mappedPath = null;
				try { mappedPath = Environment.GetEnvironmentVariable("WINDIR"); }
				catch { }
				if (mappedPath != null)
				{
					mappedPath = Path.Combine(mappedPath, @"TEMP\");
					if (CheckWritePermission(mappedPath))
						return mappedPath;
				}

                // 3.use APP_PATH/rtetemp.
                mappedPath = null;
                mappedPath = Path.Combine(HttpRuntime.AppDomainAppPath, "rtetemp");
                if (!Directory.Exists(mappedPath))
                    Directory.CreateDirectory(mappedPath);
				if (CheckWritePermission(mappedPath))
					return mappedPath;
			}

			throw new ArgumentException("RichTextEditor needs read/write permission to the temp folder. If your host doesn't allow such access, you can specify a different path by adding an entry to your Web.config file. <add key='RichTextEditorTempPath' value='/temp' /> ");
		}

		private static bool CheckWritePermission(string folderpath)
		{
			string file = Path.Combine(folderpath, "TempPathTest.txt");
			try
			{
				using (StreamWriter writer = File.CreateText(file))
				{
					writer.Write("This is a test");
				}
				if (File.Exists(file))
				{
					File.Delete(file);
				}
				return true;
			}
			catch
			{
				return false;
			}
		}
	}

	#endregion

    #region class EditorSerialize
	internal class EditorSerialize
	{
		public const int TYPE_NULL = 0;
		public const int TYPE_STRING = 1;
		public const int TYPE_INT32 = 2;
		public const int TYPE_HASHTABLE = 0x10001;
		public const int TYPE_ARRAYLIST = 0x10002;

		public static object Deserialize(System.IO.Stream ms)
		{
			System.IO.BinaryReader br = new System.IO.BinaryReader(ms, System.Text.Encoding.UTF8);
			return Deserialize(br);
		}

		private static object Deserialize(System.IO.BinaryReader br)
		{
			int type = br.ReadInt32();
			switch (type)
			{
				case TYPE_NULL:
					return null;
				case TYPE_STRING:
					return br.ReadString();
				case TYPE_INT32:
					return br.ReadInt32();
				case TYPE_HASHTABLE:
					return _DeserializeHashtable(br);
				case TYPE_ARRAYLIST:
					return _DeserializeArrayList(br);
				default:
					throw new Exception("not support type : " + type);
			}
		}

		private static object _DeserializeArrayList(System.IO.BinaryReader br)
		{
			int count = br.ReadInt32();
			ArrayList al = new ArrayList();
			for (int i = 0; i < count; i++)
				al.Add(Deserialize(br));
			return al;
		}

		private static object _DeserializeHashtable(System.IO.BinaryReader br)
		{
			int count = br.ReadInt32();
			Hashtable hs = new Hashtable();
			for (int i = 0; i < count; i++)
				hs.Add(Deserialize(br), Deserialize(br));
			return hs;
		}


		public static void Serialize(System.IO.Stream ms, object obj)
		{
			System.IO.BinaryWriter bw = new System.IO.BinaryWriter(ms, System.Text.Encoding.UTF8);
			Serialize(bw, obj);
		}

		private static void Serialize(System.IO.BinaryWriter bw, object obj)
		{
			if (obj == null)
			{
				bw.Write(TYPE_NULL);
				return;
			}
			Type type = obj.GetType();
			string typeName = type.FullName;

			switch (typeName)
			{
				case "System.String":
					bw.Write(TYPE_STRING);
					bw.Write((string)obj);
					break;
				case "System.Int32":
					bw.Write(TYPE_INT32);
					bw.Write((int)obj);
					break;
				case "System.Collections.Hashtable":
					bw.Write(TYPE_HASHTABLE);
					_SerializeHashtable(bw, obj);
					break;
				case "System.Collections.ArrayList":
					bw.Write(TYPE_ARRAYLIST);
					_SerializeArrayList(bw, obj);
					break;
				default:
					throw new Exception("not support type : " + typeName);
			}
		}

		private static void _SerializeHashtable(System.IO.BinaryWriter bw, object obj)
		{
			Hashtable hs = (Hashtable)obj;
			bw.Write(hs.Count);//count
			foreach (DictionaryEntry de in hs)
			{
				Serialize(bw, de.Key);
				Serialize(bw, de.Value);
			}
		}

		private static void _SerializeArrayList(System.IO.BinaryWriter bw, object obj)
		{
			ArrayList al = (ArrayList)obj;
			bw.Write(al.Count);//count
			foreach (object o in al)
			{
				Serialize(bw, o);
			}
		}
	}
    #endregion
}
