using System;
using System.Collections.Specialized;
using System.Configuration;
using System.Web;

namespace RTE
{
	/// <summary>
	/// Project-wide helpers of the uploader: the licence check, the configured temp folder and the
	/// URL that UploadModule serves the uploader's resources under.
	/// </summary>
	internal static class UploaderProject
	{
		// One instance, so that its licence cache lives as long as the app domain.
		private static readonly RTELicenseUtility _licenseUtility = new RTELicenseUtility();

		public static void CheckGeneralLicense()
		{
			try
			{
				_licenseUtility.CheckGeneralLicense();
			}
			catch (Exception x)
			{
				throw new RTELicenseException(EnumRTELicense.RichTextEditor, x);
			}
		}

		/// <summary>
		/// The configured upload temp folder (virtual or physical), or null when none is set.
		/// </summary>
		public static string GetTempDirectoryFromSetting()
		{
			NameValueCollection settings = ConfigurationManager.AppSettings;
			string dir = settings["RTE.AjaxUploader.TempDirectory"];
			if (string.IsNullOrEmpty(dir))
				dir = settings["CuteWebUI.AjaxUploader.TempDirectory"];
			return string.IsNullOrEmpty(dir) ? null : dir;
		}

		/// <summary>
		/// App-absolute URL of the resource handler that UploadModule answers.
		/// </summary>
		public static string GetResourceHandler(HttpContext context)
		{
			return context.Request.ApplicationPath.TrimEnd('/') + "/RTE_Uploader_Resource.axd";
		}
	}
}
