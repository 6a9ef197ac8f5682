/*
 * Runs code under a Windows account named in app settings, and packs a temp-directory setting into
 * an encrypted text token. Impersonate logs on through advapi32, duplicates the token and
 * impersonates with the duplicate. It records the helper in a per-thread slot, so a second call on
 * the same thread returns null; Dispose or ClearCurrentState undoes it. UploaderSecurity
 * serializes the temp directory with LosFormatter, encrypts it with TripleDES, and swaps the
 * Base64 symbols for two-character sequences. The key is a SHA1 hash of the configured security
 * key, and SplitUploaderSecurity reverses each step in the opposite order.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Data;
using System.Collections;
using System.IO;
using System.Text;
using System.Security.Cryptography;
using System.Runtime.InteropServices;

namespace RTE
{
  internal class ImpersonateHelper : System.IDisposable
  {
    /// <summary>
    /// Set only by Impersonate, before the helper is recorded or returned.
    /// </summary>
    private ImpContextBase _imp;

    public void Dispose()
    {
      // Clearing the per-thread slot lets a later Impersonate on this thread create a new context.
      _current = null;
      _imp.Dispose();
    }

    /// <summary>
    /// Each thread sees its own value, so impersonation on one thread does not make Impersonate
    /// return null on another.
    /// </summary>
    [ThreadStatic]
    static ImpersonateHelper _current;

    #region IUploadParameter Members

    /// <summary>
    /// The finally clears the slot even if Dispose throws, so the next Impersonate on this thread
    /// is not refused.
    /// </summary>
    public static void ClearCurrentState()
    {
      if (_current != null)
      {
        try
        {
          _current.Dispose();
        }
        finally
        {
          _current = null;
        }
      }
    }

    /// <summary>
    /// True only when both the username and the password settings are non-empty; the domain setting
    /// plays no part.
    /// </summary>
    public static bool RequireImpersonation
    {
      get
      {
        string username = Util.AppSettings["RTE.AjaxUploader.WindowsUsername"];
        if (Util.IsNullOrEmpty(username)) return false;
        string password = Util.AppSettings["RTE.AjaxUploader.WindowsPassword"];
        if (Util.IsNullOrEmpty(password)) return false;
        return true;
      }
    }

    /// <summary>
    /// Returns null when either credential is missing or this thread already holds a context; a
    /// using block accepts null. Otherwise the result must be disposed on the same thread to
    /// restore the earlier identity.
    /// </summary>
    public static IDisposable Impersonate()
    {
      string username = Util.AppSettings["RTE.AjaxUploader.WindowsUsername"];
      if (Util.IsNullOrEmpty(username)) return null;
      string password = Util.AppSettings["RTE.AjaxUploader.WindowsPassword"];
      if (Util.IsNullOrEmpty(password)) return null;
      if (_current != null)
      {
        // Attention if app pool identity(network service,local service,local system)==windows identity,fails encountered
        return null;
      }
      // The domain may be empty or absent and is passed to LogonUser as it is.
      string domainname = Util.AppSettings["RTE.AjaxUploader.WindowsDomain"];
      ImpersonateHelper helper = new ImpersonateHelper();
      helper._imp = ImpContextBase.Create(username, password, domainname);
      // If logon fails, this throws before _current is set, so the thread stays free for another
      // attempt.
      helper._imp.Impersonate();

      _current = helper;
      return helper;
    }
    #endregion




    #region ImpContextBase/ImpContext
    class ImpContextBase : IDisposable
    {
      public virtual void Impersonate()
      {
      }

      public virtual void Dispose()
      {
      }

      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
      public static ImpContextBase Create(string username, string password, string wdomain)
      {
        return new ImpContext(username, password, wdomain);
      }
    }


    class ImpContext : ImpContextBase
    {
      private const int LOGON32_PROVIDER_DEFAULT = 0;
      //This parameter causes LogonUser to create a primary token. 
      private const int LOGON32_LOGON_INTERACTIVE = 2;
      /// <summary>
      /// Impersonation level passed to DuplicateToken for the copied token.
      /// </summary>
      private const int SecurityImpersonation = 2;

      private string _un, _pw, _dm;

      private System.Security.Principal.WindowsImpersonationContext wcontext = null;

      [DllImport("advapi32.dll", SetLastError = true)]
      public static extern bool DuplicateToken(IntPtr ExistingTokenHandle,
          int SECURITY_IMPERSONATION_LEVEL, ref IntPtr DuplicateTokenHandle);

      [DllImport("advapi32.dll", SetLastError = true)]
      public static extern bool LogonUser(String lpszUsername,
          String lpszDomain, String lpszPassword,
          int dwLogonType, int dwLogonProvider, ref IntPtr phToken);

      [DllImport("kernel32.dll")]
      public static extern bool CloseHandle(IntPtr handle);

      private IntPtr logonHandle = IntPtr.Zero;

      private IntPtr dupliHandle = IntPtr.Zero;

      /// <summary>
      /// 模拟用户
      /// </summary>
      public ImpContext(string username, string password, string wdomain)
      {
        _un = username;
        _pw = password;
        _dm = wdomain;
      }

      /// <summary>
      /// Logs on interactively, duplicates the token at impersonation level, then impersonates with
      /// the duplicate. The returned context remembers the previous identity so Undo can restore
      /// it.
      /// </summary>
      public override void Impersonate()
      {
        //用新的用户信息模拟用户
        bool returnValue = LogonUser(_un, _dm, _pw,
            LOGON32_LOGON_INTERACTIVE, LOGON32_PROVIDER_DEFAULT,
            ref logonHandle);
        if (!returnValue)
        {
          int ret = Marshal.GetLastWin32Error();
          // GetLastWin32Error holds LogonUser's code because the import sets SetLastError = true.
          throw new Exception("LogonUser failed ! error code : " + ret.ToString());
        }
        bool retVal = DuplicateToken(logonHandle, SecurityImpersonation, ref dupliHandle);
        if (!retVal)
        {
          // The logon handle is closed here because the exception means Dispose will not be
          // reached for this helper.
          CloseHandle(logonHandle);
          throw new Exception("DuplicateToken failed.");
        }
        this.wcontext = System.Security.Principal.WindowsIdentity.Impersonate(dupliHandle);
      }

      public override void Dispose()
      {
        // Reverts the thread's identity first, then releases both token handles.
        wcontext.Undo();
        CloseHandle(dupliHandle);
        CloseHandle(logonHandle);
      }
    }
    #endregion
  }

  internal class UploaderSecurity
  {
    /// <summary>
    /// The only value carried inside the token.
    /// </summary>
    public string TempDirectory;

    #region Base64 confusion

    /// <summary>
    /// Maps +, = and / to !1, !2 and !3, so "ab+c=" becomes "ab!1c!2"; FixBase64Decode reverses the
    /// mapping.
    /// </summary>
    internal static string FixBase64Encode(string str)
    {
      StringBuilder builder = new StringBuilder(str);
      builder = builder.Replace("+", "!1");
      builder = builder.Replace("=", "!2");
      builder = builder.Replace("/", "!3");
      return builder.ToString();
    }

    internal static string FixBase64Decode(string str)
    {
      StringBuilder builder = new StringBuilder(str);
      builder = builder.Replace("!1", "+");
      builder = builder.Replace("!2", "=");
      builder = builder.Replace("!3", "/");
      return builder.ToString();
    }
    #endregion

    #region Split & Combine
    internal static UploaderSecurity SplitUploaderSecurity(string settingstring)
    {
      // Undoes CombineUploaderSecurity in reverse order. Restoring Base64, decoding and decrypting
      // come first; the bytes are then re-encoded because LosFormatter deserializes from a Base64
      // string.
      settingstring = FixBase64Decode(settingstring);
      string mackey = GetMacKeyString();
      byte[] byteArray = DecryptData(Convert.FromBase64String(settingstring), mackey);
      settingstring = Convert.ToBase64String(byteArray);
      // MAC checking with the same key modifier as CombineUploaderSecurity, whose output this must
      // match.
      LosFormatter los = new LosFormatter(true, mackey);
      ArrayList al = (ArrayList)(los.Deserialize(settingstring));
      UploaderSecurity sec = new UploaderSecurity();
      // Only the first list element is read.
      sec.TempDirectory = (string)(al[0]);
      return sec;
    }

    internal string CombineUploaderSecurity()
    {
      ArrayList al = new ArrayList();
      al.Add(this.TempDirectory);
      string mackey = GetMacKeyString();
      LosFormatter los = new LosFormatter(true, mackey);
      StringWriter sw = new StringWriter();
      los.Serialize(sw, al);
      // LosFormatter writes Base64 text, so it is turned back into bytes before encryption.
      byte[] byteArray = Convert.FromBase64String(sw.ToString());
      return FixBase64Encode(Convert.ToBase64String(Encrypt(byteArray, mackey)));
    }
    #endregion

    #region <<Encrypting&Decrypting>>

    public static byte[] Encrypt(string strdat, string strkey)
    {
      byte[] src = System.Text.Encoding.UTF8.GetBytes(strdat);
      return Encrypt(src, strkey);
    }

    /// <summary>
    /// FlushFinalBlock pads to the 8-byte TripleDES block, so 10 input bytes give 16 bytes of
    /// output.
    /// </summary>
    public static byte[] Encrypt(byte[] bsdat, string strkey)
    {
      MemoryStream memStreamOutput = new MemoryStream();
      TripleDES tdes = CreateTDES(strkey);
      using (ICryptoTransform encrypt = tdes.CreateEncryptor())
      {
        using (CryptoStream cs = new CryptoStream(memStreamOutput, encrypt, CryptoStreamMode.Write))
        {
          cs.Write(bsdat, 0, bsdat.Length);
          cs.FlushFinalBlock();
        }
      }
      return memStreamOutput.ToArray();
    }

    public static string Decrypt(byte[] srcdat, string strkey)
    {
      byte[] decrypt;
      int len;
      TripleDES tdes = CreateTDES(strkey);
      using (ICryptoTransform encrypt = tdes.CreateDecryptor())
      {
        using (CryptoStream cs = new CryptoStream(new MemoryStream(srcdat), encrypt,
         CryptoStreamMode.Read))
        {
          // Plaintext is never longer than ciphertext, so this buffer fits it; len is the count
          // returned by Read.
          decrypt = new byte[srcdat.Length * 2];
          len = cs.Read(decrypt, 0, decrypt.Length);
        }
      }
      return Encoding.UTF8.GetString(decrypt, 0, len);
    }

    public static byte[] DecryptData(byte[] srcdat, string strkey)
    {
      byte[] decrypt;
      int len;
      TripleDES tdes = CreateTDES(strkey);
      using (ICryptoTransform encrypt = tdes.CreateDecryptor())
      {
        using (CryptoStream cs = new CryptoStream(new MemoryStream(srcdat), encrypt,
          CryptoStreamMode.Read))
        {
          decrypt = new byte[srcdat.Length * 2];
          len = cs.Read(decrypt, 0, decrypt.Length);
        }
      }
      // Trims the buffer to the bytes actually read.
      byte[] result = new byte[len];
      Buffer.BlockCopy(decrypt, 0, result, 0, len);
      return result;
    }

    /// <summary>
    /// The provider's random key and IV supply only their lengths, 24 and 8 bytes by default.
    /// Override then replaces every byte from the key string, using masks 0xF0 and 0x0F, so the
    /// same string always yields the same key and IV.
    /// </summary>
    public static TripleDES CreateTDES(string strkey)
    {
      TripleDES TDESalg;
      byte[] key = Encoding.UTF8.GetBytes(strkey);

      TDESalg = new TripleDESCryptoServiceProvider();
      byte[] deskey = TDESalg.Key;
      byte[] iv = TDESalg.IV;

      UploaderSecurity.Override(key, deskey, 0xF0);
      UploaderSecurity.Override(key, iv, 0x0F);
      TDESalg.Key = deskey;
      TDESalg.IV = iv;
      return TDESalg;
    }

    /// <summary>
    /// Each src byte is XORed with mask. Positions inside dst get that value minus i; later src
    /// bytes wrap and fold in as (dst[i % dstlen] - i) XOR value. Example with src {0x41}, a 2-byte
    /// dst and mask 0x0F: dst becomes {0x4E, 0x4D}. An empty src or dst makes the modulo throw
    /// DivideByZeroException.
    /// </summary>
    public static void Override(byte[] src, byte[] dst, byte mask)
    {
      int max = Math.Max(src.Length, dst.Length);
      int srclen = src.Length;
      int dstlen = dst.Length;

      for (int i = 0; i < max; i++)
      {
        byte sb = src[i % srclen];
        sb = (byte)(sb ^ mask);
        if (i < dstlen)
        {
          dst[i] = (byte)(sb - i);
        }
        else
        {
          byte d = (byte)(dst[i % dstlen] - i);
          d = (byte)(d ^ sb);
          dst[i % dstlen] = d;
        }
      }
    }
    #endregion

    /// <summary>
    /// Computed on first use and then reused, so later setting changes are not seen.
    /// </summary>
    static string _mackey;

    internal static string GetMacKeyString()
    {
      if (_mackey == null)
      {
        string key = Util.AppSettings["RTE.AjaxUploader.SecurityKey"];
        if (Util.IsNullOrEmpty(key))
        {
          key = "AjaxUploader-SecurityKey-HashPasswordForStoringInConfigFile";
        }
        // SHA1 gives 40 hex characters; the 40 bytes are spread over the 24-byte key and 8-byte
        // IV.
        _mackey = System.Web.Security.FormsAuthentication.HashPasswordForStoringInConfigFile(key, "SHA1");
      }
      return _mackey;
    }
  }
}
