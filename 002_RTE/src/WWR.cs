using System;
using System.Threading;
using System.Web;

namespace RTE
{
	/// <summary>
	/// Wraps the request's HttpWorkerRequest: forwards every member to it, counts the body bytes read
	/// into UploadStatus.UploadedLength, and in stream mode serves the body that StreamManager kept
	/// after it stored the posted file in a temp file.
	/// </summary>
	internal static class WWR
	{
		public static HttpWorkerRequest New(HttpWorkerRequest inner, UploadStatus status)
		{
			if (inner == null) throw new ArgumentNullException("inner");
			return new Wrapper(inner, status);
		}

		/// <summary>
		/// Switches to stream mode when the body is not read yet and StreamManager can take the file
		/// out of it (large multipart posts); the StreamManager goes into Context.Items.
		/// </summary>
		public static void ChangeToStreamModeIfNeeded(HttpWorkerRequest wwr, HttpContext ctx)
		{
			Wrapper w = (Wrapper)wwr;
			if (w._sm != null || w._readCalled) return;
			StreamManager sm = new StreamManager(ctx);
			if (sm.LoadRequest(w))
			{
				w._sm = sm;
				ctx.Items[typeof(StreamManager)] = sm;
			}
		}

		public static bool IsStreamMode(HttpWorkerRequest wwr)
		{
			return ((Wrapper)wwr)._sm != null;
		}

		public static bool IsReadEntityBodyCalled(HttpWorkerRequest wwr)
		{
			return ((Wrapper)wwr)._readCalled;
		}

		private sealed class Wrapper : HttpWorkerRequest
		{
			private readonly HttpWorkerRequest _wr;
			private readonly UploadStatus _status;
			internal StreamManager _sm;
			internal bool _readCalled;

			public Wrapper(HttpWorkerRequest wr, UploadStatus status)
			{
				_wr = wr;
				_status = status;
			}

			public override byte[] GetPreloadedEntityBody()
			{
				return _sm != null ? _sm.GetPreloadedEntityBody() : _wr.GetPreloadedEntityBody();
			}

			public override int GetPreloadedEntityBodyLength()
			{
				if (_sm != null) return 0;
				return _wr.GetPreloadedEntityBodyLength();
			}

			public override bool IsEntireEntityBodyIsPreloaded()
			{
				return _sm == null && _wr.IsEntireEntityBodyIsPreloaded();
			}

			public override int ReadEntityBody(byte[] buffer, int size)
			{
				if (_sm != null) return _sm.ReadEntityBody(buffer, size);
				_readCalled = true;
				int n = _wr.ReadEntityBody(buffer, size);
				if (_status != null && n > 0) Interlocked.Add(ref _status.UploadedLength, n);
				return n;
			}

			public override int GetTotalEntityBodyLength()
			{
				return _sm != null ? _sm.ContentLength : _wr.GetTotalEntityBodyLength();
			}

			public override string GetKnownRequestHeader(int index)
			{
				if (_sm != null && index == HeaderContentLength) return _sm.ContentLength.ToString();
				return _wr.GetKnownRequestHeader(index);
			}

			public override string GetUnknownRequestHeader(string name) { return _wr.GetUnknownRequestHeader(name); }
			public override string[][] GetUnknownRequestHeaders() { return _wr.GetUnknownRequestHeaders(); }
			public override string GetServerVariable(string name) { return _wr.GetServerVariable(name); }
			public override string GetAppPath() { return _wr.GetAppPath(); }
			public override string GetAppPathTranslated() { return _wr.GetAppPathTranslated(); }
			public override string GetFilePath() { return _wr.GetFilePath(); }
			public override string GetFilePathTranslated() { return _wr.GetFilePathTranslated(); }
			public override string GetPathInfo() { return _wr.GetPathInfo(); }
			public override string MapPath(string virtualPath) { return _wr.MapPath(virtualPath); }
			public override string GetProtocol() { return _wr.GetProtocol(); }
			public override string GetServerName() { return _wr.GetServerName(); }
			public override bool IsSecure() { return _wr.IsSecure(); }
			public override bool IsClientConnected() { return _wr.IsClientConnected(); }
			public override void CloseConnection() { _wr.CloseConnection(); }
			public override byte[] GetQueryStringRawBytes() { return _wr.GetQueryStringRawBytes(); }
			public override void EndOfRequest() { _wr.EndOfRequest(); }
			public override void FlushResponse(bool finalFlush) { _wr.FlushResponse(finalFlush); }
			public override string GetHttpVerbName() { return _wr.GetHttpVerbName(); }
			public override string GetHttpVersion() { return _wr.GetHttpVersion(); }
			public override string GetLocalAddress() { return _wr.GetLocalAddress(); }
			public override int GetLocalPort() { return _wr.GetLocalPort(); }
			public override string GetQueryString() { return _wr.GetQueryString(); }
			public override string GetRawUrl() { return _wr.GetRawUrl(); }
			public override string GetRemoteAddress() { return _wr.GetRemoteAddress(); }
			public override int GetRemotePort() { return _wr.GetRemotePort(); }
			public override string GetUriPath() { return _wr.GetUriPath(); }
			public override void SendKnownResponseHeader(int index, string value) { _wr.SendKnownResponseHeader(index, value); }
			public override void SendResponseFromFile(string filename, long offset, long length) { _wr.SendResponseFromFile(filename, offset, length); }
			public override void SendResponseFromFile(IntPtr handle, long offset, long length) { _wr.SendResponseFromFile(handle, offset, length); }
			public override void SendResponseFromMemory(byte[] data, int length) { _wr.SendResponseFromMemory(data, length); }
			public override void SendStatus(int statusCode, string statusDescription) { _wr.SendStatus(statusCode, statusDescription); }
			public override void SendUnknownResponseHeader(string name, string value) { _wr.SendUnknownResponseHeader(name, value); }
		}
	}

	/// <summary>
	/// An IAsyncResult for work that finished synchronously.
	/// </summary>
	internal class CompletedAsyncResult : IAsyncResult
	{
		private readonly object _state;
		private ManualResetEvent _event;

		public CompletedAsyncResult(object state)
		{
			_state = state;
		}

		public object AsyncState { get { return _state; } }
		public bool CompletedSynchronously { get { return true; } }
		public bool IsCompleted { get { return true; } }

		public WaitHandle AsyncWaitHandle
		{
			get
			{
				if (_event == null) _event = new ManualResetEvent(true);
				return _event;
			}
		}
	}
}
