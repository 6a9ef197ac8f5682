/*
 * Adapts Xceed compression classes to Stream wrappers. The deflate pair compresses or decompresses
 * each Write call on its own into an inner stream. The gzip pair passes reads or writes through to
 * an Xceed GZipCompressedStream. Each class supports one direction only, and the other direction
 * throws InvalidOperationException.
 */
using System;
using System.IO;

using Xceed.Compression;
using Xceed.Compression.Formats;

namespace RTE
{
	/// <summary>
	/// Makes derived streams non-seekable: length, position, seeking and resizing all throw
	/// InvalidOperationException.
	/// </summary>
	internal abstract class BaseZipStream : Stream
	{
		public override bool CanSeek 
		{
			get 
			{
				return false;
			}
		} 
		public override long Length 
		{
			get 
			{
				throw new InvalidOperationException();
			}
		} 
		public override long Position 
		{
			get 
			{
				throw new InvalidOperationException();
			}
			set 
			{
				throw new InvalidOperationException();
			}
		} 
		public override long Seek(long offset, SeekOrigin origin)
		{
			throw new InvalidOperationException();
		} 
		public override void SetLength(long value)
		{
			throw new InvalidOperationException();
		}
	}

	/// <summary>
	/// Despite its name, this stream is write-only. Each Write decompresses just that buffer and
	/// writes the result to the inner stream, so every Write must hold a whole compressed block.
	/// </summary>
	internal class InflaterInputStream : BaseZipStream
	{
		public InflaterInputStream(Stream inner) 
		{
			if (inner == null)
				throw new ArgumentNullException("inner");
			s = inner;
		}
		public override bool CanRead
		{
			get 
			{
				return false;
			}
		}
		public override bool CanWrite
		{
			get 
			{
				return true;
			}
		} 
		public override void Flush()
		{
			s.Flush();
		}
		public override int Read(byte[] buffer, int offset, int count)
		{
			throw new InvalidOperationException();
		}
		public override void Write(byte[] buffer, int offset, int count)
		{
			byte[] decompressedData = ZLibCompressedStream.Decompress(buffer, offset, count);
			s.Write(decompressedData, 0, decompressedData.Length);
		} 

		private Stream s;
	}

	/// <summary>
	/// Derives from MemoryStream, but Write never stores data in it. Each call, WriteByte included,
	/// is compressed on its own at the highest level and sent to the inner stream, so single-byte
	/// writes each produce a separate compressed block.
	/// </summary>
	internal class DeflaterOutputStream : MemoryStream
	{
		public DeflaterOutputStream(Stream inner) 
		{
			if (inner == null) throw new ArgumentNullException("inner");
			s = inner;
		}
		public override bool CanRead
		{
			get 
			{
				return false;
			}
		} 
		public override bool CanWrite
		{
			get 
			{
				return true;
			}
		} 
		public override void Flush()
		{
			s.Flush();
		}
		public override int Read(byte[] buffer, int offset, int count)
		{
			throw new InvalidOperationException();
		}
		public override void Write(byte[] buffer, int offset, int count)
		{
			byte[] compressedData = ZLibCompressedStream.Compress(buffer, offset, count, CompressionMethod.Deflated, CompressionLevel.Highest);
			s.Write(compressedData, 0, compressedData.Length);
		} 
		public override void WriteByte(byte value)
		{
			Write(new byte[] { value }, 0, 1);
		}
		/// <summary>
		/// Only flushes the inner stream, since every Write has already sent its output.
		/// </summary>
		public void Finish()
		{
			Flush();
		}

		private Stream s;
	}

	internal class GZipInputStream : BaseZipStream
	{
		public GZipInputStream(Stream inner) 
		{
			if (inner == null)
				throw new ArgumentNullException("inner");
			gzip = new GZipCompressedStream(inner);
		}
		public override void Close() 
		{
			gzip.Close();
		} 
		public override void Flush() 
		{
			gzip.Flush();
		}
		public override int Read(byte[] buffer, int offset, int count) 
		{
			return gzip.Read(buffer, offset, count);
		} 
		public override void Write(byte[] buffer, int offset, int count) 
		{
			throw new InvalidOperationException();
		} 
		public override bool CanRead 
		{
			get 
			{
				return true;
			}
		} 
		public override bool CanWrite 
		{
			get 
			{
				return false;
			}
		} 
		private GZipCompressedStream gzip;
	}

	internal class GZipOutputStream : BaseZipStream
	{
		public GZipOutputStream (Stream inner) 
		{
			if (inner == null) throw new ArgumentNullException("inner");
			// Compresses at the Normal level.
			gzip = new GZipCompressedStream(inner, CompressionLevel.Normal); 
		}
		/// <summary>
		/// Close, which Dispose calls, closes the gzip stream and so completes its output; GZip.Zip
		/// depends on this before reading the array.
		/// </summary>
		public override void Close() 
		{
			gzip.Close();
		} 
		public override void Flush() 
		{
			gzip.Flush();
		} 
		public override void Write(byte[] buffer, int offset, int count) 
		{
			gzip.Write(buffer, offset, count);
		} 
		public override int Read(byte[] buffer, int offset, int count) 
		{
			throw new InvalidOperationException();
		} 
		public override bool CanRead {
			get 
			{
				return false;
			}
		} 
		public override bool CanWrite {
			get 
			{
				return true;
			}
		} 
		private GZipCompressedStream gzip;
	}
}
