/*
 * Reads a stream through two equal buffers, so bytes a little behind and ahead of the cursor can
 * be peeked or revisited without seeking the underlying stream. position indexes both buffers as
 * one range: the first holds older data and the second the block loaded most recently. Once
 * reading passes backwardSize bytes into the second buffer, the buffers swap and the second is
 * refilled. BeginRead loads the buffers. EndRead moves the base stream to the logical position and
 * empties the buffers, so the next BeginRead reloads them.
 */
using System;
using System.IO;

namespace RTE.Converters.CodeLib.Compress
{
	internal class DoubleBufferedStreamReader
	{
		public enum WorkMode
		{
			Reading,
			Seeking
		}

		private Stream baseStream;


		private int bufferSize;
		private int markerPos;
		private int position;
		public  int dataLength;
		private long basePosition;

		private byte[] firstBuffer;
		private byte[] secondBuffer;

		public WorkMode Mode
		{
			get
			{
				if (isReading)
					return WorkMode.Reading;
				else
					return WorkMode.Seeking;
			}
			set
			{
				switch (value)
				{
					case WorkMode.Reading:
						isReading = true;
						break;
					case WorkMode.Seeking:
						isReading = false;
						break;
					default:
						throw new Exception("Invalid WorkMode value.");
				}
			}
		}

		private bool isReading = true;

		public DoubleBufferedStreamReader(Stream stream, int forwardSize, int backwardSize)
		{
			baseStream = stream;
			bufferSize = forwardSize + backwardSize;
			// Swap point, backwardSize bytes into the second buffer. After a swap the cursor is at
			// least backwardSize bytes into the new first buffer, so that many earlier bytes stay
			// readable.
			markerPos = bufferSize + backwardSize;
			
			firstBuffer = new byte[bufferSize];
			secondBuffer= new byte[bufferSize];
			BeginRead();
		}

		public void BeginRead()
		{
			if (dataLength == 0)
			{
				// If the base stream has already been read, up to bufferSize bytes before its
				// position go into the tail of the first buffer. Example: with bufferSize 100 and
				// position 30, bytes 0 to 29 land in firstBuffer[70..99].
				if (baseStream.Position > 0)
				{
					long start = Math.Max(0, (baseStream.Position - bufferSize));
					int num    = (int)(baseStream.Position - start);
					baseStream.Position = start;
					baseStream.Read(firstBuffer, bufferSize-num, num);
				}

				FillBuffer();

				// The cursor starts at the head of the second buffer, which matches the base
				// stream's position when BeginRead was called.
				position = bufferSize;
			}
		}

		public byte PeekByte()
		{
			if (position < bufferSize)
				return firstBuffer[position];
			else
				return secondBuffer[position - bufferSize];
		}

		public byte ReadByte()
		{
			byte result = PeekByte();
			position++;
			
			CheckPosition();
			
			return result;
		}

		private void CheckPosition()
		{
			if(ShouldSwapBuffer())
				SwapBuffer();
		}

		private bool ShouldSwapBuffer()
		{
			// Swaps only in Reading mode, and only if the second buffer was filled completely. A
			// short fill means the end of the stream is already loaded.
			return (isReading && position >= markerPos && dataLength == bufferSize);
		}

		private bool OnFirstBuffer(int position)
		{
			if (position >= 0 && position < bufferSize)
				return true;
			if (position >= bufferSize && position <= bufferSize + dataLength)
				return false;
		
			throw new Exception ("Out of seeking range.");
		}


		private void SwapBuffer()
		{
			// Swap buffer
			byte[] temp = firstBuffer;
			firstBuffer = secondBuffer;
			secondBuffer = temp;

			// Reset position
			position -= bufferSize;
						
			FillBuffer();
		}

		private void FillBuffer()
		{
			// basePosition is the base stream position just past the last loaded byte, and
			// Position is computed from it.
			dataLength = baseStream.Read(secondBuffer, 0, bufferSize); // reading next bufferSize bytes;
			basePosition = baseStream.Position;
		}

		public byte[] ReadBytes(int count)
		{
			byte[] result = PeekBytes(count);
			position += result.Length;
			
			CheckPosition();
			
			return result;
		}

		public byte[] PeekBytes(int count)
		{
			if (count < 0)
				throw new ArgumentOutOfRangeException("count can't be negative");
			// Requests are cut to the bytes loaded in the two buffers, so the result can be
			// shorter than count.
			if (position + count > bufferSize + dataLength)
				count = bufferSize + dataLength - position;

			byte[] result = new byte[count];

			if (position + count <= bufferSize)
			{
				Buffer.BlockCopy(firstBuffer, position, result, 0, count);
			}
			else
			{
				// A range that begins in the first buffer and ends in the second is copied in two
				// parts.
				if (position < bufferSize)
				{
					int num = bufferSize - position;
					Buffer.BlockCopy(firstBuffer, position, result, 0, num);
					Buffer.BlockCopy(secondBuffer, 0, result, num, count - num);
				}
				else
				{
					Buffer.BlockCopy(secondBuffer, position - bufferSize, result, 0, count);
				}
			}

			return result;
		}

		public byte[] ReadToEnd()
		{
			// ReadBytes caps this at the bytes currently loaded.
			int count = (int)(Length - Position);
			return ReadBytes(count);
		}

		public long Position
		{
			get
			{ 
				// Logical position is basePosition minus the loaded bytes still ahead of the
				// cursor. Example: with bufferSize 100, dataLength 100, basePosition 300 and
				// position 150, the offset is 50 and the result is 250.
				long offset = bufferSize + dataLength - position;
				return (basePosition - offset);
			}

			set
			{
				// Moves the cursor by the difference from the current Position, then swaps if
				// reading has passed the swap point.
				int offset = (int)(value - Position);
				position += offset;
				CheckPosition();
			}

		}

		public long Length
		{
			get
			{ 
				return baseStream.Length;
			}
		}

		public bool IsEndReached
		{
			get
			{
				return (Position == Length);
			}
		}

		public Stream BaseStream
		{
			get
			{
				return baseStream;
			}
			set
			{
				baseStream = value;
			}
		}

		public void EndRead()
		{
			baseStream.Position = Position;
			// Setting dataLength to zero makes the next BeginRead reload from the base stream.
			position = -1;
			dataLength = 0;
		}
	}
}
