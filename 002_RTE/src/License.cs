/*
 * Caches editor licenses per license type and server, loads them through a license provider, and
 * throws when one is missing or invalid; also defines the exception that carries the failing
 * license type.
 */
using System;
using System.Collections;
using System.IO;
using System.ComponentModel.Design;
using System.ComponentModel;
using System.Xml.Serialization;
using System.Security.Cryptography;
using System.Runtime.Serialization;
using System.Web;

namespace RTE
{
	[Serializable()]
	public class RTELicenseException:Exception,ISerializable
	{
		private EnumRTELicense _lt;
		/// <summary>
		/// The message reads "Check &lt;type&gt; License Failed", followed by " : " and the inner
		/// message when there is one.
		/// </summary>
		public RTELicenseException(EnumRTELicense licenseType, Exception innerException):base("Check "+licenseType+" License Failed"+(innerException==null?"":" : "+innerException.Message)){
			_lt = licenseType;
		} 
		
		/// <summary>
		/// The type is serialized under the name "LicenseType", which this constructor and
		/// GetObjectData must both use.
		/// </summary>
		protected RTELicenseException(SerializationInfo info,StreamingContext context):
			base(info,context){
			_lt = (EnumRTELicense)info.GetValue("LicenseType",typeof(EnumRTELicense));
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("LicenseType", _lt);
		}

		public EnumRTELicense LicenseType
		{
			get{return _lt;}
		}
	}

	internal class RTELicenseUtility
	{
		private Hashtable licenses = Hashtable.Synchronized(new Hashtable());
		
		private void CheckLicense(RTELicense license)
		{
			if(license == null)
				throw new Exception("License File Does Not Exist!");
			if(!license.IsValid)
				throw new Exception("License File is Invalid: " + license.InvalidMessage);
		}

		public RTELicense CheckGeneralLicense()
		{
			RTELicense license = GetCachedLicense(EnumRTELicense.RichTextEditor);
			CheckLicense(license);
			return license;
		}
		
		/// <summary>
		/// On a miss the license is loaded and stored. A null result is stored too, so the next
		/// call loads it again.
		/// </summary>
		public RTELicense GetCachedLicense(EnumRTELicense licenseType)
		{
			string key = GetDictKey(licenseType);

			RTELicense lic = (RTELicense)licenses[key];
			if(lic == null)
			{
				lic = CheckLicense(licenseType);
				licenses[key] = lic;
			}
			return lic;
		}

		/// <summary>
		/// Needs a current HTTP request. The key has the form
		/// "&lt;type&gt;:&lt;LOCAL_ADDR&gt;:&lt;SERVER_NAME&gt;", so each address and host name
		/// pair gets its own cached license.
		/// </summary>
		protected string GetDictKey(EnumRTELicense licenseType)
		{
			HttpContext context = HttpContext.Current;
			if(context == null)
				throw new Exception("HttpContext Not Found");

			string localaddr = context.Request.ServerVariables["LOCAL_ADDR"];
			string host = context.Request.ServerVariables["SERVER_NAME"];
			if(localaddr == null)
				throw new Exception("Failed to get the LOCAL_ADDR");
			if(host == null)
				throw new Exception("Failed to get the SERVER_NAME");

			string key = licenseType + ":" + localaddr + ":" + host;
			return key;
		}

		protected RTELicense CheckLicense(EnumRTELicense licenseType)
		{
			return GetLicense(licenseType);
		}

		/// <summary>
		/// Only RichTextEditor has a provider. Passing true lets the provider throw instead of
		/// returning null.
		/// </summary>
		private RTELicense GetLicense(EnumRTELicense licenseType)
		{
			LicenseProvider lp;
			if(licenseType == EnumRTELicense.RichTextEditor)
			{
				lp = new RTELicenseProvider();
			}
			else
			{
				throw new ArgumentException("Unknown license type : " + licenseType);
			}

			LicenseContext licctx = new LicenseContext();
			if(licctx.UsageMode != LicenseUsageMode.Runtime)
				throw new Exception("unknown LicenseContext");

			return (RTELicense)lp.GetLicense(licctx, typeof(RTELicense), null, true);
		}

		/// <summary>
		/// Replaces each byte b with 255 - b, so applying it twice restores the input; for example,
		/// 0x10 becomes 0xEF.
		/// </summary>
		private static void InvertBytes(byte[] bytes)
		{
			int l = bytes.Length;
			for(int i=0; i<l; i++)
			{
				bytes[i] = (byte)(255 - bytes[i]);
			}
		}
	}
}
