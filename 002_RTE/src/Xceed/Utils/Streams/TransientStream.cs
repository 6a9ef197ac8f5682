/*
 * Every read, write, seek, flush and property call goes to the wrapped stream, each after a check
 * of a disposed flag. Closing only drops the reference and sets that flag, so later calls on this
 * wrapper throw ObjectDisposedException while the wrapped stream stays open for its owner.
 */
using System;
using System.IO;

namespace Xceed.Utils.Streams
{
	// This stream wraps any other stream and does not pass calls to
	// the Close() method on to it. It is used to prevent other classes
	// from closing a stream that they did not create.

	internal class TransientStream : Stream
	{
		/// <summary>
		/// Null is rejected here because every member dereferences m_innerStream without its own
		/// null check.
		/// </summary>
		public TransientStream( Stream innerStream )
		{
			if( innerStream == null )
				throw new ArgumentNullException( "innerStream" );
			
            m_innerStream   = innerStream;
		}

		private TransientStream()
		{
		}

		public override bool CanRead
		{
			get 
			{ 
				this.CheckIfDisposed();
				return m_innerStream.CanRead; 
			}
		}

		public override bool CanSeek
		{
			get 
			{
				this.CheckIfDisposed();
				return m_innerStream.CanSeek; 
			}
		}

		public override bool CanWrite
		{
			get 
			{
				this.CheckIfDisposed();
				return m_innerStream.CanWrite; 
			}
		}

		public override long Length
		{
			get 
			{
				this.CheckIfDisposed();
				return m_innerStream.Length; 
			}
		}

		public override long Position
		{
			get 
			{
				this.CheckIfDisposed();
				return m_innerStream.Position; 
			}
			set
			{
				this.CheckIfDisposed();
				m_innerStream.Position = value; 
			}
		}

		public override void Flush()
		{
			this.CheckIfDisposed();
			m_innerStream.Flush();
		}

		public override long Seek( long offset, SeekOrigin origin )
		{
			this.CheckIfDisposed();
			return m_innerStream.Seek( offset, origin );
		}

		public override void SetLength( long value )
		{
			this.CheckIfDisposed();
			m_innerStream.SetLength( value );
		}

		public override int Read( byte[] buffer, int offset, int count )
		{
			this.CheckIfDisposed();
			return m_innerStream.Read( buffer, offset, count );
		}

		public override void Write( byte[] buffer, int offset, int count )
		{
			this.CheckIfDisposed();
			m_innerStream.Write( buffer, offset, count );
		}

		public override int ReadByte()
		{
			this.CheckIfDisposed();
			return m_innerStream.ReadByte();
		}

		public override void WriteByte( byte value )
		{
			this.CheckIfDisposed();
			m_innerStream.WriteByte( value );
		}

        /// <summary>
        /// Neither base Close nor the inner stream's Close is called. A second Close does nothing
        /// because m_disposed is already set.
        /// </summary>
        public override void Close()
		{
			this.Dispose( true );
			GC.SuppressFinalize( this );
		}

		/// <summary>
		/// Nulling the reference is the only teardown, so the wrapped stream is left for its owner
		/// to close.
		/// </summary>
		protected virtual void Dispose( bool disposing )
		{
			if( !m_disposed )
			{
				if( disposing )
				{
				}

                m_innerStream = null;
				m_disposed    = true;
			}
		}

		/// <summary>
		/// Each forwarding member calls this first, so after Close it throws
		/// ObjectDisposedException instead of failing on the nulled reference.
		/// </summary>
		private void CheckIfDisposed()
		{
			if( m_disposed )
				throw new ObjectDisposedException( typeof( TransientStream ).Name,
                                                   "Cannot access a stream once it has been closed." );
		}

        /// <summary>
        /// This runs only if Close was never called, since Close suppresses finalization.
        /// </summary>
        ~TransientStream()
		{
			Dispose( false );
		}

        bool            m_disposed    = false;
        Stream          m_innerStream = null;
	}
}
