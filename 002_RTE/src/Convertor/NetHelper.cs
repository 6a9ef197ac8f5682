/*
 * Downloads a resource from a URL into memory. Each Get overload opens a web request, copies the
 * whole response body through ReadStream into a MemoryStream, and returns null if anything fails.
 */
using System;
using System.IO;
using System.Net;

namespace RTE.Convertor
{
	/// <summary>
	/// NetHelper contains method for download image or other resource.
	/// </summary>
	public class NetHelper
	{
		public NetHelper()
		{
		}
		public static Stream Get(String url)
		{
			try
			{
				using (WebResponse response = WebRequest.Create(url).GetResponse())
				using (Stream responseStream = response.GetResponseStream())
				{
					// The body is copied before returning because both using blocks dispose the
					// response and its stream as control leaves them.
					return ReadStream(responseStream);
				}
			}
			catch (WebException ex)
			{
				if (ex.Response != null) ex.Response.Close();
				return null;
			}
			catch
			{
				return null;
			}
		}

		public static Stream Get(System.Uri url)
		{
			try
			{
				using (WebResponse response = WebRequest.Create(url).GetResponse())
				using (Stream responseStream = response.GetResponseStream())
				{
					return ReadStream(responseStream);
				}
			}
			catch (WebException ex)
			{
				if (ex.Response != null) ex.Response.Close();
				return null;
			}
			catch
			{
				return null;
			}
		}

		private static Stream ReadStream(Stream stream)
		{
			MemoryStream MS = new MemoryStream();
			byte[] chunk = new byte[2048];
			int bytesRead = 0;
			// Reads 2048-byte chunks until Read returns 0; the MemoryStream's position is left at
			// the end of the written data.
			while ((bytesRead = stream.Read(chunk,0,2048)) > 0)
			{
				MS.Write(chunk,0,bytesRead);
			}

			return MS;
		}
	}
}
