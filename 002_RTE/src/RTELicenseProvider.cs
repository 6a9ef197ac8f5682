using System;
using System.ComponentModel;
using System.IO;
using System.Security.Cryptography;
using System.Text;
using System.Web;

namespace RTE
{
	/// <summary>
	/// A licence read from a licence file; IsValid is false when the file does not verify or is not
	/// for this product and host.
	/// </summary>
	public class RTELicense : License
	{
		private string _key;
		private bool _valid;
		private string _message;

		internal RTELicense(string key, bool valid, string message)
		{
			_key = key;
			_valid = valid;
			_message = message;
		}

		public override string LicenseKey
		{
			get { return _key; }
		}

		public bool IsValid
		{
			get { return _valid; }
		}

		public string InvalidMessage
		{
			get { return _message; }
		}

		public override void Dispose()
		{
		}
	}

	/// <summary>
	/// Looks for the licence file "RTE.lic" in the application's bin folder, the application root and the
	/// folder of this assembly. The file holds two lines: the licence text (Base64 of UTF-8
	/// "Product=...;Hosts=a,b") and its RSA/SHA1 signature (Base64), verified against the public key in
	/// internal.snk.cs. No file found: null.
	/// </summary>
	internal class RTELicenseProvider : LicenseProvider
	{
		public const string LicenseFileName = "RTE.lic";

		public RTELicenseProvider()
		{
		}

		public override License GetLicense(LicenseContext context, Type type, object instance, bool allowExceptions)
		{
			string file = FindLicenseFile();
			if (file == null)
				return null;
			string[] lines = File.ReadAllText(file).Split(new char[] { '\r', '\n' }, StringSplitOptions.RemoveEmptyEntries);
			if (lines.Length < 2)
				return new RTELicense(null, false, "bad format");
			byte[] data, sign;
			try
			{
				data = Convert.FromBase64String(lines[0].Trim());
				sign = Convert.FromBase64String(lines[1].Trim());
			}
			catch (FormatException)
			{
				return new RTELicense(null, false, "bad format");
			}
			using (RSACryptoServiceProvider rsa = new RSACryptoServiceProvider())
			{
				rsa.FromXmlString(CuteChatRsaKey.PublicKey);
				if (!rsa.VerifyData(data, new SHA1CryptoServiceProvider(), sign))
					return new RTELicense(null, false, "signature does not match");
			}
			string text = Encoding.UTF8.GetString(data);
			string product = null, hosts = null;
			foreach (string part in text.Split(';'))
			{
				int p = part.IndexOf('=');
				if (p <= 0) continue;
				string name = part.Substring(0, p).Trim();
				if (name == "Product") product = part.Substring(p + 1).Trim();
				else if (name == "Hosts") hosts = part.Substring(p + 1);
			}
			if (product != EnumRTELicense.RichTextEditor.ToString())
				return new RTELicense(text, false, "not a licence for " + EnumRTELicense.RichTextEditor);
			HttpRequest req = HttpContext.Current.Request;
			foreach (string h in (hosts ?? "").Split(','))
			{
				string host = h.Trim();
				if (host.Length > 0 && (string.Compare(host, req.ServerVariables["SERVER_NAME"], true) == 0 || host == req.ServerVariables["LOCAL_ADDR"]))
					return new RTELicense(text, true, null);
			}
			return new RTELicense(text, false, "not licensed for this host");
		}

		private static string FindLicenseFile()
		{
			string[] dirs = { HttpRuntime.BinDirectory, HttpRuntime.AppDomainAppPath, Path.GetDirectoryName(typeof(RTELicenseProvider).Assembly.Location) };
			foreach (string dir in dirs)
			{
				if (string.IsNullOrEmpty(dir)) continue;
				string file = Path.Combine(dir, LicenseFileName);
				if (File.Exists(file))
					return file;
			}
			return null;
		}
	}
}
