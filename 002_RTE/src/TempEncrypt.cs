/*
 * Reads an optional temp-encryption key from app settings when the class is first used. If that
 * key is present, CheckAllowRequestFiles throws. WrapStream returns the stream it is given
 * unchanged.
 */
using System;
using System.IO;
using System.Security.Cryptography;
using System.Web;
using System.Web.UI;
using System.Security.Permissions;
using System.Web.UI.WebControls;

namespace RTE
{
  class TempEncrypt
  {
    static string AppSettingsTempEncryptKey = Util.AppSettings["RTE.AjaxUploader.TempEncryptKey"];

    public static bool HasTempEncryptKey
    {
      get
      {
        return !string.IsNullOrEmpty(AppSettingsTempEncryptKey);
      }
    }

    public static void CheckAllowRequestFiles()
    {
      if (TempEncrypt.HasTempEncryptKey)
        throw new Exception("Asp.net request files shall not be used.");
    }

    public static Stream WrapStream(Stream stream)
    {
      return stream;
    }
  }
}
