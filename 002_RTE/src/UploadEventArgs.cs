using System;
using System.IO;

namespace RTE
{
	/// <summary>
	/// Arguments of PersistedFileEventHandler: a file kept by the uploader's provider.
	/// </summary>
	public class PersistedFileEventArgs : EventArgs
	{
	}

	/// <summary>
	/// Arguments of UploadFileEventHandler: a file being uploaded.
	/// </summary>
	public class UploadFileEventArgs : EventArgs
	{
	}
}
