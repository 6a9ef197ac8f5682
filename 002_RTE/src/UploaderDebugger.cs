/*
 * Shared helpers for the uploader. UploaderDebugger hashes the machine key string from
 * UploaderSecurity, and wraps or unwraps a string with a MAC-protected LosFormatter under that
 * same key. Util cleans file names and tests paths. It reads upload parameters from the request
 * and parses multipart headers. It reads size limits from appSettings and from the httpRuntime
 * section. It also loads the embedded uploader script, escapes strings for JavaScript and formats
 * byte sizes. Several results are cached in static fields, so they are shared by every request in
 * the process. Once read, they are not re-read.
 */
using System.Text.RegularExpressions;
using System.Web.UI;
using System.Web.UI.Design;
using System.Reflection;
using System.Security.Permissions;
using System.Web;
using System.Web.UI.WebControls;
using System;
using System.Drawing.Design;
using System.Data;
using System.IO;
using System.Text;
using System.Threading;
using System.Security.Cryptography;
using System.Collections;
using System.Collections.Specialized;
using System.Web.UI.HtmlControls;

namespace RTE
{
  public class UploaderDebugger
  {
    public static string GetMacKeyHash()
    {
      string str = UploaderSecurity.GetMacKeyString();
      SHA1CryptoServiceProvider sha1hasher = new SHA1CryptoServiceProvider();
      byte[] hashedByte = sha1hasher.ComputeHash(Encoding.UTF8.GetBytes(str));
      // The result is the SHA-1 digest as 40 upper-case hex characters, with the dashes of
      // BitConverter removed.
      return BitConverter.ToString(hashedByte).Replace("-", "");
    }

    public static string EncryptFromMachineSetting(string data)
    {
      string MACKEY = UploaderSecurity.GetMacKeyString();
      // With MAC enabled under the machine key string, the output can only be deserialized under
      // the same key, as DecryptFromMachineSetting does.
      LosFormatter los = new LosFormatter(true, MACKEY);
      ArrayList al = new ArrayList();
      al.Add(data);
      StringWriter sw = new StringWriter();
      los.Serialize(sw, al);

      return sw.ToString();
    }

    public static string DecryptFromMachineSetting(string str)
    {
      string MACKEY = UploaderSecurity.GetMacKeyString();
      LosFormatter los = new LosFormatter(true, MACKEY);
      // This expects the one-element ArrayList that EncryptFromMachineSetting wrote, and returns
      // its string.
      ArrayList al = (ArrayList)(los.Deserialize(str));
      return (string)al[0];
    }
  }

  class Util
  {
    #region IsNullOrEmpty
    public static bool TryParse(string str, out int val)
    {
      if (!IsNullOrEmpty(str))
      {
        try
        {
          // Text that Convert cannot turn into an int is caught. The method then falls through,
          // sets val to 0 and returns false, as it does for null or empty input.
          val = Convert.ToInt32(str);
          return true;
        }
        catch { }
      }

      val = 0;
      return false;
    }
    #endregion

    public static void WaitForFS(UploaderFSAction action)
    {
      Thread.Sleep(10);
      // The extra wait comes from an appSetting named after the action, for example
      // "RTE.AjaxUploader.WaitFor" followed by the enum member name. A missing, non-numeric or
      // non-positive value adds no wait beyond the fixed 10 ms.
      string delay = AppSettings["RTE.AjaxUploader.WaitFor" + action.ToString()];
      if (Util.IsNullOrEmpty(delay))
        return;
      int sleeptime;
      if (!int.TryParse(delay, out sleeptime))
        return;
      if (sleeptime < 1)
      {
        return;
      }
      Thread.Sleep(sleeptime);
    }

    static char[] InvalidPathChars = Path.InvalidPathChars;

    public static bool IsPhysicalPath(string path)
    {
      if (path == null)
        throw new ArgumentNullException("path");
      if (path.Length == 0)
        throw new Exception("invalid empty path");
      char first = path[0];
      // A leading '/' or '~' marks a virtual path. Anything else is physical only if it is rooted.
      // Example: "C:\temp" gives true, "~/UploaderTemp" gives false and "temp" gives false.
      if (first == '/')
        return false;
      else if (first == '~')
        return false;
      return Path.IsPathRooted(path);
    }

    public static void FixIOBug(string filepath)
    {
      if (!File.Exists(filepath))
      {
        // If the file does not exist yet, this polls every 100 ms, up to 88 times, or about 8.8
        // seconds, then goes on either way.
        for (int i = 0; i < 88; i++)
        {
          Thread.Sleep(100);
          if (File.Exists(filepath))
          {
            break;
          }
        }
      }

      FileOptions opt = (FileOptions)0x20000000;
      // The file is opened for reading with the given options and closed at once. The open throws
      // if the file is still missing.
      using (new FileStream(filepath, FileMode.Open, FileAccess.Read, FileShare.Read, 4096, opt)) { }
    }

    public static string GetFileName(string filepath)
    {
      string fname = filepath;
      // Everything up to the last '/' or '\' is dropped, whichever separator the client used.
      int path = fname.LastIndexOfAny(new char[] { '/', '\\' });
      if (path != -1)
        filepath = filepath.Substring(path + 1);

      char[] badchars = new char[] { '<', '>', '|', ':', '"', '*', '?' };
      char[] INVALIDCHARS = new char[InvalidPathChars.Length + badchars.Length];
      Array.Copy(InvalidPathChars, 0, INVALIDCHARS, 0, InvalidPathChars.Length);
      Array.Copy(badchars, 0, INVALIDCHARS, InvalidPathChars.Length, badchars.Length);
      int badchar = filepath.IndexOfAny(INVALIDCHARS);
      if (badchar == -1)
        return filepath;

      char[] chars = filepath.ToCharArray();
      StringBuilder filename = new StringBuilder();
      foreach (char c in chars)
      {
        if (Array.IndexOf<char>(INVALIDCHARS, c) != -1)//bad char
        {
          // Each invalid character becomes "_x", its hex code and "_". Example: "C:\dir\a?b.txt"
          // gives "a?b.txt", and then "a_x3F_b.txt".
          filename.Append("_x").Append(((int)c).ToString("X")).Append("_");
        }
        else
        {
          filename.Append(c);
        }
      }
      return filename.ToString();
    }

    public static string GetFullPath(string newpath)
    {
      if (newpath == null)
        throw new ArgumentNullException("newpath");
      // Physical paths are returned unchanged. Virtual ones are mapped through the current
      // request, which must exist.
      if (IsPhysicalPath(newpath) && (!newpath.StartsWith("/")))
        return newpath;
      HttpContext ctx = HttpContext.Current;
      if (ctx != null)
        return ctx.Server.MapPath(newpath);
      throw new Exception("HttpContext.Current not available,Please use rooted path.");
    }

    static Hashtable _checkedFolders = new Hashtable();

    public static bool CheckWritePermission(string folderpath)
    {
      if (folderpath == null)
        throw new ArgumentNullException("folderpath");

      string key = folderpath.ToLower();
      lock (_checkedFolders)
      {
        // Only folders that passed are cached, keyed in lower case. A failed folder is tested
        // again on the next call.
        if (_checkedFolders.ContainsKey(key))
          return true;

        // The test file gets a new GUID in its name, so concurrent checks on the same folder
        // cannot collide. It is deleted only after a successful write.
        string testfile = Path.Combine(folderpath, "writetest_" + Guid.NewGuid() + ".txt");
        bool success = false;
        try
        {
          using (StreamWriter sw = File.CreateText(testfile))
          {
            sw.Write("This is a test");
          }
          success = true;
          _checkedFolders[key] = folderpath;
        }
        catch { }
        finally
        {
          if (success)
          {
            File.Delete(testfile);
          }
        }
        return success;
      }
    }

    #region AppSettings

    public static NameValueCollection AppSettings
    {
      get
      {
        return System.Configuration.ConfigurationManager.AppSettings;
      }
    }
    #endregion

    #region QueryString

    static char[] _INVALID_QUERYSTRING = "<>".ToCharArray();

    public static string GetUploadParam(HttpContext context, string name)
    {
      // Parameters stored in Context.Items take precedence over the request's own query string.
      NameValueCollection qs = (NameValueCollection)context.Items["RTE.AjaxUploader.QueryString"];
      string str = qs != null ? qs[name] : context.Request.QueryString[name];
      if (str == null)
      {
        // If the parameter is still missing, the query part of the HTTP_X_REWRITE_URL header is
        // searched. Names match without regard to case, and the last match wins. Example:
        // "/p.aspx?uploaderid=a%20b" gives "a b" for "UploaderID".
        string x_rewrite_url = context.Request.ServerVariables["HTTP_X_REWRITE_URL"];
        if (!Util.IsNullOrEmpty(x_rewrite_url))
        {
          int q = x_rewrite_url.IndexOf('?');
          if (q != -1)
          {
            string params_str = x_rewrite_url.Substring(q + 1);
            string[] param_array = params_str.Split(new char[] { '&' });
            string compare_param = name + "=";
            foreach (string param_str in param_array)
            {
              if (param_str.StartsWith(compare_param, StringComparison.OrdinalIgnoreCase))
              {
                str = param_str.Substring(compare_param.Length);
                str = HttpUtility.UrlDecode(str);
              }
            }
          }
        }
      }
      if (str == null)
      {
        return null;
      }
      // A value containing '<' or '>' is replaced by "Invalid-" followed by the name.
      if (str.IndexOfAny(_INVALID_QUERYSTRING) != -1)
        return "Invalid-" + name;
      return str;
    }
    #endregion

    #region Post Data

    public static string FindBoundary(HttpContext context)
    {
      string boundary_str = null;

      string input = context.Request.ContentType;
      // The value after "boundary=", which is 9 characters long, runs up to the next ';'. It is
      // trimmed of spaces and quotes and prefixed with "--". Example: "multipart/form-data;
      // boundary=abc" gives "--abc".
      int ptr = input.IndexOf("boundary=");
      if (ptr != -1)
      {
        int end = input.IndexOf(";", ptr);
        if (end == -1)
          boundary_str = input.Substring(ptr + 9);
        else
          boundary_str = input.Substring(ptr + 9, end - ptr - 9);
        boundary_str = boundary_str.Trim().Trim(new char[] { '\'', '\"' });
      }
      if (boundary_str == null)
      {
        return null;
      }
      boundary_str = "--" + boundary_str;
      return boundary_str;
    }

    public static bool ParseFileName(string line, ref string filename)
    {
      int p1 = line.ToLower().IndexOf("filename=");
      if (p1 == -1)
        return false;
      p1 += 9;

      // False when nothing follows "filename=".
      if ((p1 + 1) > line.Length)
        return false;

      int p2;
      string filename_str = line.Substring(p1).Trim();
      // A quoted name runs to the matching closing quote, or to the end if there is none. An
      // unquoted name runs to the next ';' and loses any quote characters. Example:
      // filename="C:\x\a.txt" gives "a.txt" after GetFileName.
      if (filename_str[0] == '\'' || filename_str[0] == '"')
      {
        p2 = filename_str.IndexOf(filename_str[0], 1);
        if (p2 == -1)
          p2 = filename_str.Length;
        filename = filename_str.Substring(1, p2 - 1).Trim();
      }
      else
      {
        p2 = line.IndexOf(";", p1);
        if (p2 == -1)
          p2 = line.Length;
        filename = line.Substring(p1, p2 - p1).Trim().Replace("'", "").Replace("\"", "");
      }
      filename = GetFileName(filename);
      return true;
    }

    #endregion

    public static void ValidateShortName(string filename)
    {
      if (IsNullOrEmpty(filename))
        throw new ArgumentNullException("filename");
      string filename_lower = filename.ToLower();
      // The match is on a substring anywhere in the name, so "a.php.jpg" and "x.aspx" are both
      // refused.
      if (filename_lower.IndexOf(".php") != -1)
        throw new Exception("Uploading *.php* is denied");
      if (filename_lower.IndexOf(".asp") != -1)
        throw new Exception("Uploading *.asp* is denied");
      char[] chars = Path.GetInvalidPathChars();
      if (filename.IndexOfAny(new char[] { '\\', '/' }) != -1 || filename.IndexOfAny(chars) != -1)
        throw new Exception("INVALID FILENAME:" + filename);
    }

    #region custom configure setting

    /// <summary>
    /// Zero means not read yet. After the read, the field holds the parsed value, or -1 when the
    /// setting is missing or not an integer, so later calls skip the lookup. A setting of "0"
    /// stores 0, so it is read again on every call.
    /// </summary>
    static int _globalmaxsize = 0;

    public static bool GetGlobalMaxSizeKB(out int size)
    {
      size = -1;
      if (_globalmaxsize == 0)
      {
        string str = Util.AppSettings["RTE.AjaxUploader.GlobalMaxSizeKB"];
        if (!IsNullOrEmpty(str))
        {
          try
          {
            size = int.Parse(str);
          }
          catch (Exception) { }
        }
        _globalmaxsize = size;
      }
      else
      {
        size = _globalmaxsize;
      }
      return size > 0;
    }

    /// <summary>
    /// The same caching as the global limit, for the RTE.AjaxUploader.DefaultMaxSizeKB setting.
    /// </summary>
    static int _defaultmaxsize = 0;

    public static bool GetDefaultMaxSizeKB(out int size)
    {
      size = -1;
      if (_defaultmaxsize == 0)
      {
        string str = Util.AppSettings["RTE.AjaxUploader.DefaultMaxSizeKB"];
        if (!IsNullOrEmpty(str))
        {
          try
          {
            size = int.Parse(str);
          }
          catch (Exception) { }
        }
        _defaultmaxsize = size;
      }
      else
      {
        size = _defaultmaxsize;
      }
      return size > 0;
    }

    /// <summary>
    /// Returns -1 when no default is configured.
    /// </summary>
    public static int GetDefaultMaxSizeKB()
    {
      int max;
      GetDefaultMaxSizeKB(out max);
      return max;
    }
    #endregion

    #region runtime setting

    static int _runtimemaxsize = 0;

    public static bool GetRuntimeMaxSizeKB(out int size)
    {
      size = -1;
      if (_runtimemaxsize == 0)
      {
        try
        {
          // The value is MaxRequestLength of the httpRuntime section. If reading the configuration
          // throws SecurityException, the size stays -1, and that is cached.
          InternalGetNumberSetting(ref size, "system.web/httpRuntime", new string[] { "MaxRequestLength" });
        }
        catch (System.Security.SecurityException) { }
        _runtimemaxsize = size;
      }
      else
      {
        size = _runtimemaxsize;
      }
      return size > 0;
    }

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
    private static bool InternalGetNumberSetting(ref int size, string section, params string[] propnames)
    {
      object val = System.Configuration.ConfigurationSettings.GetConfig(section);
      if (val == null)
        return false;

      // Each name steps one public property deeper from the section object. A null at any step
      // returns false and leaves size unchanged.
      foreach (string propname in propnames)
      {
        System.Reflection.PropertyInfo pi = val.GetType().GetProperty(propname, System.Reflection.BindingFlags.Instance
                                                                               | System.Reflection.BindingFlags.Public);
        val = pi.GetValue(val, null);
        if (val == null)
          return false;
      }

      size = System.Convert.ToInt32(val);
      return true;
    }
    #endregion

    internal static void ValidateLicense(HttpContext context)
    {
      UploaderProject.CheckGeneralLicense();
    }

    public static bool IsNullOrEmpty(string value)
    {
      if (value == null)
        return true;
      return value.Length == 0;
    }

    static object synclockobj = new object();
    static DateTime _time = DateTime.MaxValue;

    public static DateTime AssemblyFileTime
    {
      get
      {
        // _time starts at DateTime.MaxValue, so the first call reads the assembly file's last
        // write time. If that read fails, today's date is used.
        if (_time > DateTime.Now)
        {
          try
          {
            string location = typeof(Util).Assembly.Location;
            _time = File.GetLastWriteTime(location);
          }
          catch
          {
            _time = DateTime.Now.Date;
          }
        }
        return _time;
      }
    }

    static string _scriptcode;
    static string _encodedscriptcode;

    public static string GetScriptCode()
    {
      if (_scriptcode != null)
        return _scriptcode;
      lock (synclockobj)
      {
        // This is checked again inside the lock, so two threads racing past the first check load
        // the resource only once.
        if (_scriptcode != null)
          return _scriptcode;
        using (Stream str = typeof(UploaderBase).Assembly.GetManifestResourceStream("RTE.Resources.uploader.js"))
        {
          using (StreamReader r = new StreamReader(str, Encoding.UTF8))
          {
            _scriptcode = r.ReadToEnd();
          }
        }
      }
      return _scriptcode;
    }

    public static string GetEncodeScriptCode()
    {
      if (_encodedscriptcode != null)
        return _encodedscriptcode;
      // The script is HTML-encoded, and each CRLF pair becomes "&#13;", so the line feed of each
      // pair is dropped.
      _encodedscriptcode = HttpUtility.HtmlEncode(Util.GetScriptCode()).Replace("\r\n", "&#13;");
      return _encodedscriptcode;
    }
    #region JSEncode

    public static string JSEncode(string str)
    {
      if (str == null)
        return "";
      // The pattern matches backslash, double quote, CR, LF, single quote, '<', '>' and '&'.
      Regex regex = new Regex("\\\\|\\\"|\\r|\\n|\\'|\\<|\\>|\\&", RegexOptions.IgnoreCase | RegexOptions.Compiled | RegexOptions.Singleline);
      return regex.Replace(str, new MatchEvaluator(JSEncodeReplace));
    }

    static string JSEncodeReplace(Match m)
    {
      char ch = m.Value[0];

      const string hexchars = "0123456789ABCDEF";

      // The low 8 bits of the character become two hex digits. Example: '<' (0x3C) becomes "\x3C".
      int lo = ch & 15;
      int hi = (ch & 240) / 16;

      return "\\x" + hexchars[hi] + hexchars[lo];
    }
    #endregion

    public static string GetSizeString(double size)
    {
      if (size < 1024)
        return size + "Bytes";
      // Kilobytes are rounded to a whole number before formatting. Example: 1536 bytes gives 2,
      // shown as "2.0KB". 200000 bytes gives 195, shown as "195KB". Values under 1024 bytes are
      // shown as "500Bytes".
      size = Math.Round(size / 1024);
      if (size < 100)
      {
        return size.ToString("##0.0") + "KB";
      }
      else if (size < 1024)
      {
        return size.ToString("#,##0") + "KB";
      }
      else
      {
        // Megabytes are rounded from the already rounded kilobytes, with the same formats as for
        // KB.
        size = Math.Round(size / 1024);
        if (size < 100)
        {
          return size.ToString("##0.0") + "MB";
        }
        else
          return size.ToString("#,##0") + "MB";
      }
    }
  }
}
