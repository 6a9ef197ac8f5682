namespace Xceed.Compression
{
	/// <summary>
	/// Holds the key given through Formats.Licenser; nothing checks it.
	/// </summary>
	public class Licenser
	{
		public static string LicenseKey { get; set; }
	}
}
