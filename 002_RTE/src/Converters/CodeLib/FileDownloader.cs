/*
 * Fetches a resource through WebRequest into a stream, a byte array or a local file. It reads in
 * 1024-byte blocks and raises ProgressChanged after each block when the length is known, then
 * DownloadComplete when the download ends without being cancelled. Every public Download overload
 * leads into the stream overload, which builds its requests with the shared proxy, credentials and
 * user agent. A nonzero start point resumes a transfer with an HTTP range request or, where that
 * is not possible, by reading and dropping the leading bytes. DownloadAsync runs the same path on
 * a thread-pool thread.
 */
using System;
using System.Net;
using System.IO;
using System.Threading;


namespace RTE.Converters.CodeLib
{
	/// <summary>
	/// Summary description for FileDownloader.
	/// </summary>
    internal class FileDownloader
    {
        private const int BlockSize = 1024;
        private IWebProxy proxy;
        private ICredentials credentials;
        private string userAgent;

        public IWebProxy Proxy
        {
            get { return proxy; }
            set { proxy = value; }
        }

        public ICredentials Credentials
        {
            get { return credentials; }
            set { credentials = value; }
        }

        public string UserAgent
        {
            get { return userAgent; }
            set { userAgent = value; }
        }


        public FileDownloader()
        { }

        public FileDownloader(IWebProxy proxy, ICredentials credentials)
        {
            this.proxy = proxy;
            this.credentials = credentials;
        }

        /// <summary>
        /// Checked before each block is written. Once set, it stays set for this instance, so any
        /// later download also stops before writing its first block.
        /// </summary>
        private bool cancelled;

        /// <summary>
        /// 取消下载
        /// </summary>
        public void Cancel()
        {
            cancelled = true;
        }

        /// <summary>
        /// 从URL下载文件到内存
        /// </summary>
        /// <param name="uri"></param>
        /// <returns></returns>
        public byte[] Download(Uri uri)
        {
            // Starts at byte 0 and holds the whole body in memory until ToArray copies it out.
            using (MemoryStream ms = new MemoryStream())
            {
                this.Download(uri, 0, ms);
                return ms.ToArray();
            }
        }

		/// <summary>
		/// 从URL下载文件到本地
		/// </summary>
		/// <param name="uri">Uri对象.使用URL/文件路径/绝对路径</param>
		/// <param name="destfile">要被存储到的本地文件的全名</param>
        public void Download(Uri uri, String destfile)
        {
            // File.Create replaces an existing file, so this overload always starts at byte 0.
            using (FileStream fs = File.Create(destfile))
            {
                this.Download(uri, 0, fs);
            }
        }

		/// <summary>
		/// 从URL下载文件到本地流
		/// <code>return: 下载得来的字节数</code>
		/// </summary>
		/// <param name="uri"></param>
		/// <param name="startPoint"></param>
		/// <param name="output"></param>
        public int Download(Uri uri, long startPoint, Stream output)
        {
            WebResponse response = null;
            // Count of leading bytes to read and drop before copying. It stays 0 when the server
            // honours the range request.
            long target = 0;
            try
            {
                WebRequest request = this.GetRequest(uri);

                if (request is HttpWebRequest && UserAgent != null)
                {
                    (request as HttpWebRequest).UserAgent = UserAgent;
                }

                response = request.GetResponse();
                ValidateResponse(response, uri);
                long filesize = -1;
                try
                {
                    // The value is -1 when the response gives no length, and then no progress
                    // events are raised.
                    filesize = response.ContentLength;
                }
                catch (NotSupportedException)
                {
                    filesize = response.GetResponseStream().Length;
                }
                if (startPoint > 0)
                {
                    if (request is HttpWebRequest)
                    {
                        // Without a known length no range is requested, and the prefix is skipped
                        // while reading instead.
                        if (filesize == -1)
                            target = startPoint;
                        else
                        {
                            // A start point at or past the end leaves nothing to fetch. The method
                            // returns 0 without raising DownloadComplete, and the finally block
                            // still closes the first response.
                            if (startPoint < filesize)
                            {
                                // The first response only supplied the length. A new request with
                                // the Range header replaces it, and the old response is closed
                                // before the new one is fetched.
                                request = this.GetRequest(uri);
                                (request as HttpWebRequest).AddRange((int)startPoint);
                                response.Close();
                                response = request.GetResponse();
                                ValidateResponse(response, uri);
                                // A server that ignores the range sends the whole file again.
                                if ((response as HttpWebResponse).StatusCode != HttpStatusCode.PartialContent)
                                    target = startPoint;
                            }
                            else
                                return 0;
                        }
                    }
                    else
                    {
                        // Non-HTTP requests, such as file URIs, get no range, so the first
                        // startPoint bytes are skipped while reading.
                        target = startPoint;
                    }
                }
                Stream remote = response.GetResponseStream();
                for (int i = 0; i < target; i++)
                    remote.ReadByte();
                int bytesReceived = 0;
                byte[] buffer = new byte[BlockSize];
                // The loop ends when Read returns 0 at the end of the stream, or at the next block
                // after Cancel.
                int chunkSize = remote.Read(buffer, 0, BlockSize);
                while (chunkSize > 0)
                {
                    if (cancelled)
                        break;
                    output.Write(buffer, 0, chunkSize);
                    bytesReceived += chunkSize;
                    // Compares the bytes received in this call with the length from the first
                    // response, so 2048 of 4096 gives PercentDone 50.
                    if (filesize > -1)
                        this.RaiseProgressChanged(bytesReceived, filesize);
                    chunkSize = remote.Read(buffer, 0, BlockSize);
                }
                if (cancelled == false)
                {
                    this.OnDownloadComplete();
                }
                // Counts only the bytes written to output by this call, not any skipped ones.
                return bytesReceived;
            }
            finally{               
                // Runs on every exit, including the early return and any exception from
                // GetResponse, ValidateResponse or the stream.
                if(response!=null)response.Close();
            }
        }

        private WebRequest GetRequest(Uri uri)
        {
            WebRequest ret = WebRequest.Create(uri);
            // Credentials are set only on HTTP requests, while the proxy is set on every request.
            if (ret is HttpWebRequest)
            {
                ret.Credentials = credentials;
            }
            ret.Proxy = this.proxy;
            return ret;
        }

        private static void ValidateResponse(WebResponse response, Uri url)
        {
            if (response is HttpWebResponse)
            {
                HttpWebResponse r = response as HttpWebResponse;
                // Only 404 becomes an ArgumentException here, and any other status code passes.
                if (r.StatusCode == HttpStatusCode.NotFound)
                {
                    throw new ArgumentException(string.Format("Could not download \"{0}\" - NotFound StatusCode responsed.", url));
                }
            }
        }

        /// <summary>
        /// Backing delegates for the two events. The add and remove accessors combine handlers into
        /// these fields, and the raise methods check them for null.
        /// </summary>
        private EventHandler DownloadCompleteEvent;

        public event EventHandler DownloadComplete
        {
            add { DownloadCompleteEvent = (EventHandler)Delegate.Combine(DownloadCompleteEvent, value); }
            remove { DownloadCompleteEvent = (EventHandler)Delegate.Remove(DownloadCompleteEvent, value); }
        }

        private DownloadProgressHandler DownloadProgress;

        public event DownloadProgressHandler ProgressChanged
        {
            add { DownloadProgress = (DownloadProgressHandler)Delegate.Combine(DownloadProgress, value); }
            remove { DownloadProgress = (DownloadProgressHandler)Delegate.Remove(DownloadProgress, value); }
        }

        private void OnDownloadComplete()
        {
            if (DownloadCompleteEvent != null)
                DownloadCompleteEvent(this, new EventArgs());
        }

        /// <summary>
        /// DownloadEventArgs takes the total first and the current count second, the reverse of
        /// this method's parameters.
        /// </summary>
        private void RaiseProgressChanged(long current, long target)
        {
            if (DownloadProgress != null)
                DownloadProgress(this, new DownloadEventArgs(target, current));
        }

        //异步下载部分
        public void DownloadAsync(Uri uri, long startPoint, Stream output)
        {
            // Returns at once. Output must stay open until the download ends; an error is reported
            // through ProgressChanged with its message as DownloadState.
            WaitCallback callback = new WaitCallback(WaitCallbackMethod);
            // WaitCallback takes a single object, so the arguments go into one array whose indexes
            // and types must match the unpacking in WaitCallbackMethod.
            object[] args = new object[3];
            args[0] = uri;
            args[1] = startPoint;
            args[2] = output;
            ThreadPool.QueueUserWorkItem(callback, args);
        }

        private void WaitCallbackMethod(object data)
        {
            object[] args = data as object[];
            Uri uri = (Uri)args[0];
            // startPoint was boxed as a long, so it must be unboxed as long, and any other cast
            // throws.
            long startPoint = (long)args[1];
            Stream output = (Stream)args[2];
            try
            {
                // Progress and completion events are raised on this thread-pool thread, so
                // handlers that touch UI objects must switch threads themselves.
                this.Download(uri, startPoint, output);
            }
            catch (Exception ex)
            {
                // An exception left on a thread-pool thread would end the process.
                if (DownloadProgress != null)
                    DownloadProgress(this, new DownloadEventArgs(ex.Message));
            }
        }

    }
}
