/*
 * Streams a large multipart upload out of the ASP.NET worker request, saving one file part's
 * content to a temporary file and keeping the rest of the body in memory. LoadRequest checks
 * whether the request qualifies, picks the temp directory and file, then calls ParseFile, which
 * parses the part headers, writes the file bytes to disk and cuts the file back at its closing
 * boundary. The in-memory remainder, which lacks the file part, is then served through
 * ReadEntityBody and ContentLength, while OpenFileStream reopens the saved file. Dispose deletes
 * the temp file, so OpenFileStream only works before it runs. UploadStatus is a plain holder for
 * upload progress counters and flags.
 */
using System;
using System.IO;
using System.Web;
using System.Web.UI;
using System.Drawing.Imaging;
using System.Security.Cryptography;
using System.Text;

namespace RTE
{
    /// <summary>
    /// Holds progress figures for one upload; Start takes the time the instance is created, and the
    /// flags all start false.
    /// </summary>
    internal class UploadStatus
    {
        public int ContentLength;
        public int UploadedLength;
        public string Error;
        public DateTime Start = DateTime.Now;
        public bool Finish = false;
        public bool Disconnect = false;
        public bool Intercept = false;
    }

    internal class StreamManager : IDisposable
    {
        private HttpContext _context;
        private MemoryStream _reqstream;

        public string TempFilePath;
        public string FileName;
        public string FileType;
        public int FileLength;
        public bool HasFile = false;

        public StreamManager(HttpContext context)
        {
            _context = context;
        }

        /// <summary>
        /// Lets LoadRequest go ahead only when the body is still unread, tracing is off, the body
        /// is at least 204800 bytes and a multipart boundary can be found; otherwise LoadRequest
        /// returns false without touching the request.
        /// </summary>
        private bool PreInit(HttpWorkerRequest wr)
        {
            if (wr.IsEntireEntityBodyIsPreloaded()) return false;
            if (_context.Trace.IsEnabled) return false;
            if (_context.Request.ContentLength < 204800) return false;
            string boundary = Util.FindBoundary(_context);
            if (boundary == null) return false;
            return true;
        }

        /// <summary>
        /// Returns false when the request does not qualify or the temp file cannot be created. When
        /// parsing fails it deletes the temp file and rethrows. On success FileLength holds the
        /// saved file size and the in-memory body is rewound for reading.
        /// </summary>
        public bool LoadRequest(HttpWorkerRequest wr)
        {
            if (!PreInit(wr)) return false;

            FileStream filestream = null;
            try
            {
                string tempdir = null;
                bool norooted = false;
                // A temp directory carried in the ContextValue upload parameter wins over the
                // configured one. "~/UploaderTemp" is the last fallback.
                string contextvalue = Util.GetUploadParam(_context, "ContextValue");
                if (!Util.IsNullOrEmpty(contextvalue))
                {
                    UploaderSecurity us = UploaderSecurity.SplitUploaderSecurity(contextvalue);
                    if (!Util.IsNullOrEmpty(us.TempDirectory)) tempdir = us.TempDirectory;
                }
                if (Util.IsNullOrEmpty(tempdir))
                {
                    tempdir = UploaderProject.GetTempDirectoryFromSetting();
                    if (Util.IsNullOrEmpty(tempdir)) tempdir = "~/UploaderTemp"; else norooted = true;
                }
                if (!Util.IsPhysicalPath(tempdir)) tempdir = _context.Server.MapPath(tempdir);
                // The directory is created only when it came from the setting; the ContextValue or
                // default directory must already exist, or opening the file fails and LoadRequest
                // returns false.
                if (norooted)
                {
                    if (!Directory.Exists(tempdir)) Directory.CreateDirectory(tempdir);
                }

                TempFilePath = Path.Combine(tempdir, "_aspnet1xtemp_" + Guid.NewGuid().ToString().Replace('-', '_') + ".resx");
                // CreateNew fails rather than overwrite if a file with this GUID-based name
                // already exists.
                filestream = new FileStream(TempFilePath, FileMode.CreateNew, FileAccess.ReadWrite, FileShare.ReadWrite);
            }
            catch (Exception) //别删除这个可能不起眼的catch，防止因为没有权限等可能会引发的问题，要留给catch者操作。
            {
                return false;
            }

            _reqstream = new MemoryStream();
            try
            {
                // Fills _reqstream with the body minus the file part and filestream with the raw
                // file bytes.
                ParseFile(_context, wr, _reqstream, filestream, out FileName, out FileType);
            }
            catch
            {
                filestream.Close();
                Dispose();
                throw;
            }

            FileLength = (int)filestream.Length;
            filestream.Close();

            _reqstream.Seek(0, SeekOrigin.Begin);
            HasFile = true;
            return true;
        }

        /// <summary>
        /// Always null, so readers get the whole stripped body through ReadEntityBody.
        /// </summary>
        public byte[] GetPreloadedEntityBody()
        {
            return null;
        }

        /// <summary>
        /// Reads sequentially from the stripped body and returns 0 at its end; _reqstream is only
        /// assigned in LoadRequest.
        /// </summary>
        public int ReadEntityBody(byte[] buffer, int size)
        {
            return _reqstream.Read(buffer, 0, size);
        }

        public int ContentLength
        {
            get { return (int)_reqstream.Length; }
        }

        public Stream OpenFileStream()
        {
            return new FileStream(TempFilePath, FileMode.Open, FileAccess.Read, FileShare.Read);
        }

        public void Dispose()
        {
            if (TempFilePath != null && File.Exists(TempFilePath))
            {
                File.Delete(TempFilePath);
            }
        }

        /// <summary>
        /// Removes the temp file at collection time if Dispose was never called; exceptions are
        /// swallowed because nothing can handle them there.
        /// </summary>
        ~StreamManager()
        {
            try { Dispose(); }
            catch { }
        }

        /// <summary>
        /// Requires the file part's headers to lie within the first 64 KB of body (or the preloaded
        /// size if larger). The closing boundary and any later form parts must fit within the last
        /// 32768 bytes, plus _FCCSIZE.
        /// </summary>
        public static void ParseFile(HttpContext context, HttpWorkerRequest wr, MemoryStream reqstream, FileStream filestream, out string filename, out string filetype)
        {
            filename = null;
            filetype = null;

            string boundary = Util.FindBoundary(context);
            if (boundary == null) throw new Exception("no boundary");
            byte[] boundaryBytes = Encoding.ASCII.GetBytes(boundary.ToCharArray());
            
            int offset = 0;
            int totalBytes = context.Request.ContentLength;

            byte[] buffer;
            int inputStreamOffset = 0;
            byte[] preloaded = wr.GetPreloadedEntityBody();
            if (preloaded != null && preloaded.Length > 0)
            {
                buffer = new byte[Math.Max(preloaded.Length, 0x10000)];
                Buffer.BlockCopy(preloaded, 0, buffer, 0, preloaded.Length);
                inputStreamOffset = preloaded.Length;
                offset = preloaded.Length;
            }
            else
            {
                buffer = new byte[0x10000];
            }
            // The preloaded array is reused as a 4 KB read buffer from here on.
            preloaded = new byte[0x1000];

            DateTime delay = DateTime.Now;
            TimeSpan TimeOut = TimeSpan.FromSeconds(12);
            int recvice;
            // Keeps reading until the header buffer is full or the whole body has arrived,
            // whichever comes first.
            while (buffer.Length > offset && totalBytes > inputStreamOffset)
            {
                // ready 4k each block.
                recvice = wr.ReadEntityBody(preloaded, Math.Min(preloaded.Length, buffer.Length - offset));
                // A read of 0 is retried every 100 ms; only after 12 seconds without data does the
                // upload fail.
                if (recvice == 0)
                {
                    if (DateTime.Now - delay < TimeOut)
                    {
                        System.Threading.Thread.Sleep(100);
                        continue;
                    }
                    throw new Exception("Error:Failed on ReadEntityBody, unexpected data ending (1) " + (buffer.Length - offset) + "/" + inputStreamOffset + "/" + totalBytes);
                }
                delay = DateTime.Now;
                Buffer.BlockCopy(preloaded, 0, buffer, offset, recvice);
                offset += recvice;
                inputStreamOffset += recvice;
            }

            Encoding ContentEncoding = context.Request.ContentEncoding;
            string RequestEncoding = Util.AppSettings["RTE.AjaxUploader.RequestEncoding"];
            // The "#default" value, or no setting at all, keeps the request's own encoding for
            // decoding header lines and the filename.
            if (RequestEncoding != null && RequestEncoding != "#default")
            {
                ContentEncoding = Encoding.GetEncoding(RequestEncoding);
            }

            filename = null;
            int readOffset = 0;
            bool isOkBoundary = false;
            int content_pos = 0;
            // consider \r\n----------------------------65c8331213e4     not worring.
            while (true)
            {
                // Each pass decodes one line up to its \n; running out of buffer before the blank
                // line ending the file headers is treated as malformed data.
                int pos = Array.IndexOf<byte>(buffer, 0x0a, readOffset, offset - readOffset);
                if (pos < 0) throw new Exception("Invalid form data,file header not found!");
                string line = ContentEncoding.GetString(buffer, readOffset, pos - readOffset + 1).Trim();

                int originOffset = readOffset;
                readOffset = pos + 1;

                if (line.IndexOf(boundary) > -1)
                {
                    isOkBoundary = true;
                    // content_pos marks the start of this boundary line, so everything before it
                    // belongs to earlier form parts.
                    content_pos = originOffset;
                    continue;
                }
                else
                {
                    if (isOkBoundary)
                    {
                        isOkBoundary = false;
                        // Only the line right after a boundary is checked as a Content-Disposition
                        // header; parts without a parsable filename are skipped.
                        if (line.StartsWith("Content-Disposition:") && line.ToLower().IndexOf("filename=") != -1 && Util.ParseFileName(line, ref filename)) continue;
                    }

                    if (filename != null)
                    {
                        if (line.StartsWith("Content-Type:"))
                        {
                            filetype = line.Substring(13).Trim();
                        }
                        // The blank line ends the file part's headers, leaving readOffset at the
                        // first byte of file content.
                        if (line == "")
                        {
                            break;
                        }
                    }
                }
            }

            if (filename == null) throw new Exception("file not found!");
            filename = Util.GetFileName(filename);

            if (reqstream != null)
            {
                // Earlier form parts go to the in-memory body; the file content already buffered
                // goes to disk.
                reqstream.Write(buffer, 0, content_pos);
            }
            if (readOffset < offset)
            {
                filestream.Write(buffer, readOffset, offset - readOffset);
            }

            // now all data which has been readyd in buffer are written. the rest of the body is read into the same buffer.
            delay = DateTime.Now;
            // The rest of the body is copied straight to disk using the whole buffer per read.
            while (totalBytes > inputStreamOffset)
            {
                recvice = wr.ReadEntityBody(buffer, buffer.Length);
                if (recvice == 0)
                {
                    if (DateTime.Now - delay < TimeOut)
                    {
                        System.Threading.Thread.Sleep(100);
                        continue;
                    }
                    throw new Exception("Error:Failed on ReadEntityBody, unexpected data ending (2) " + (inputStreamOffset) + "/" + totalBytes);
                }
                delay = DateTime.Now;
                inputStreamOffset += recvice;
                filestream.Write(buffer, 0, recvice);
            }

            // ignore the last block size is smaller than boundary.
            filestream.Flush();
            int controlsize = 32768;
            string _FCCSIZE = context.Request.QueryString["_FCCSIZE"];
            if (!Util.IsNullOrEmpty(_FCCSIZE))
            {
                long extrasize = Math.Max(0, int.Parse(_FCCSIZE));
                // The window grows by _FCCSIZE only up to the file length, and never shrinks below
                // 32768. With _FCCSIZE=10000 and a 100000-byte file it is 42768; with a 20000-byte
                // file it stays 32768. A non-numeric _FCCSIZE makes int.Parse throw.
                controlsize = (int)Math.Min(controlsize + extrasize, Math.Max(controlsize, Math.Min(filestream.Length, int.MaxValue)));
            }
            long _filepointer = Math.Max(0x0, filestream.Length - controlsize);
            filestream.Seek(_filepointer, SeekOrigin.Begin);
            if (controlsize > buffer.Length)
            {
                buffer = new byte[controlsize];
            }
            recvice = filestream.Read(buffer, 0, controlsize);

            // \r\n--------------------------- ...............--------------------------- [--]\r\n
            int state = 0;
            for (var i = 0; i < recvice; ++i)
            {
                byte chr = buffer[i];

                // \n starts a new match
                if (chr == 10)
                {
                    state = 0;
                    continue;
                }

                if (state == -1) continue;

                if (boundaryBytes[state] != chr)
                {
                    state = -1;
                    continue;
                }
                state++;
                if (state != boundaryBytes.Length) continue;

                // i is the last matched byte, so the boundary starts at i - state + 1; two more
                // back lands on the CR of the CRLF before it. For example, a 40-byte boundary
                // ending at i=100 gives 59.
                long boundary_begin = _filepointer + i - state - 1;
                if (reqstream != null)
                {
                    // The closing boundary and any form parts after the file are appended to the
                    // in-memory body.
                    filestream.Seek(boundary_begin, SeekOrigin.Begin);
                    while (true)
                    {
                        recvice = filestream.Read(buffer, 0, buffer.Length);
                        if (recvice <= 0) break;
                        reqstream.Write(buffer, 0, recvice);
                    }
                }
                filestream.Seek(0, SeekOrigin.Begin);
                // Truncating drops the CRLF and everything after it, leaving only the file content
                // on disk.
                filestream.SetLength(boundary_begin);

                return;
            }
            throw new Exception("Invalid form data,last boundary not found!");
        }
    }
}
