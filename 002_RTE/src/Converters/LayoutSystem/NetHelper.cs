/*
 * Downloads a URL with WebRequest and returns the full response body buffered in a MemoryStream,
 * copied in 2048-byte chunks until Read returns 0.
 */
using System;
using System.IO;
using System.Net;

namespace RTE.Converters.LayoutSystem
{
	internal class NetHelper
	{
		public NetHelper()
		{
		}

        public static Stream Get(string url)
        {
			return ReadStream(WebRequest.Create(url).GetResponse().GetResponseStream());
        }

        public static Stream Get(Uri url)
        {
            return ReadStream(WebRequest.Create(url).GetResponse().GetResponseStream());
        }

        private static Stream ReadStream(Stream stream)
        {
            MemoryStream memStream = new MemoryStream();
            byte[] buffer = new byte[2048];
            int size = 0;
            while ((size = stream.Read(buffer, 0, 2048)) > 0)
            {
                memStream.Write(buffer, 0, size);
            }
            // After the writes, Position is left at the end of the copied data.
            return memStream;
        }
    }
}
