/*
 * Keeps a static key, storing null as an empty string, and copies every assigned value to
 * Xceed.Compression.Licenser.LicenseKey.
 */
using System;

namespace Xceed.Compression.Formats
{
	public class Licenser
	{
		public static string LicenseKey
		{
			get
			{
				return _licenseKey;
			}
			set
			{
				if( value == null )
				{
					_licenseKey = String.Empty;
				}
				else
				{
					_licenseKey = value;
				}

				Xceed.Compression.Licenser.LicenseKey = _licenseKey;
			}
		}
		private static string _licenseKey = String.Empty;
	}
}
