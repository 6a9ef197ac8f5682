/*
 * Reads and writes a byte stream bit by bit, taking the bits of each byte from least significant
 * upward, with plain byte reads and writes alongside. Bit reads fetch one or two bytes at a time
 * into a BitArray and keep a cursor into it. Bit writes collect bits in a 32-bit buffer that goes
 * out every 32 bits or on Flush. Byte members use the BufferedStream directly, so they skip
 * buffered read bits and land ahead of unflushed written bits.
 */
using System;
using System.IO;
using System.Collections;

namespace RTE.Converters.CodeLib.Compress {

    internal class BitStream {

        BufferedStream stream;

        public BitStream(Stream stream) {
            this.stream = new BufferedStream(stream);
        }


        public long Length { get { return stream.Length; } }
        public long Position {
            get { return stream.Position; }
            set { stream.Position = value; }
        }

        /// <summary>
        /// Compares byte positions only, so this can be true while unread bits remain in bitBuffer.
        /// </summary>
        public bool IsEndReached {
            get { return Position == Length; }
        }
 


        /// <summary>
        /// Holds the bytes fetched by the last refill; bitsRead indexes its next unused bit and
        /// bitsRemained counts the unused bits.
        /// </summary>
        BitArray bitBuffer;


        public int bitsRead = 0;
        int bitsRemained = 0;

        /// <summary>
        /// The first bit taken becomes the most significant bit of the result. Example: with
        /// nothing buffered, reading 3 bits fetches one byte 0x05, whose BitArray bits are
        /// 1,0,1,0,... This gives 5 and leaves 5 bits.
        /// </summary>
        public int ReadBitsBigEndian(int num) {
            if (num < 1 || num > 16)
                throw new ArgumentOutOfRangeException("number of bits");

            int value;
            if (num <= bitsRemained) {
                value = GetBinaryInteger(bitBuffer, bitsRead, num); //get binary value... 
                bitsRead += num;
                bitsRemained -= num;
                return value;
            }
            else {
                // Leftover bits form the high part of the value, then the shortfall is fetched;
                // more than 8 missing bits need two bytes, which the 16-bit cap keeps enough.
                int newBits = num - bitsRemained;
                int readCount = newBits <= 8 ? 1 : 2;

                byte[] array = ReadBytes(readCount);
                // A short read returns -1 without updating the bit counters.
                if (array.Length == readCount) {
                    value = GetBinaryInteger(bitBuffer, bitsRead, bitsRemained);
                    bitBuffer = new BitArray(array);
                    value = GetBinaryInteger(value, bitBuffer, 0, newBits);
                    bitsRead = newBits;
                    bitsRemained = readCount * 8 - newBits;
                    return value;
                }
                else
                    return -1;
            }
        }

        static int GetBinaryInteger(BitArray array, int start, int count) {
            return GetBinaryInteger(0, array, start, count);
        }

        /// <summary>
        /// Each bit shifts the total left by one, so array[start] ends up most significant; with
        /// count zero, initial comes back untouched and array is never read, so a null buffer is
        /// fine before the first refill.
        /// </summary>
        static int GetBinaryInteger(int initial, BitArray array, int start, int count) {
            int result = initial;
            for (int i = start; i < start + count; i++) {
                int k = array[i] ? 1 : 0;
                result = result * 2 + k;
            }
            return result;
        }


        /// <summary>
        /// Reverses the low num bits so the first bit read is least significant: bits 1,1,0 give 6
        /// above and become 3 here.
        /// </summary>
        public int ReadBits(int num) {
            int value = ReadBitsBigEndian(num);
            BitArray array = new BitArray(BitConverter.GetBytes(value));
            return GetBinaryInteger(0, array, 0, num);
        }

        public int ReadBit() {
            return ReadBitsBigEndian(1);
        }

        /// <summary>
        /// Drops all buffered bits, up to two fetched bytes, so the next bit read starts at the
        /// stream's current byte.
        /// </summary>
        public void GotoNextByte() {
            bitsRead = 0;
            bitsRemained = 0;
        }


        public byte ReadByte() {
            return (byte)stream.ReadByte();
        }

        public int ReadByte(long offset) {
            stream.Position = offset;
            return stream.ReadByte();
        }

        /// <summary>
        /// On a short read, only the bytes obtained are returned, possibly none.
        /// </summary>
        public byte[] ReadBytes(int count) {
            byte[] values = new byte[count];
            int c = stream.Read(values, 0, count);

            if (c == count) {
                return values;
            }
            else {
                byte[] newValues = new byte[c];
                if (c > 0)
                    Array.Copy(values, newValues, c);
                return newValues;
            }
        }

        public byte[] ReadToEnd() {
            int count = (int)(Length - Position);
            return ReadBytes(count);
        }

        public byte[] PeekBytes(int count) {
            return PeekBytes(Position, count);
        }

        public byte[] PeekBytes(long offset, int length) {
            long back = Position;
            Position = offset;
            byte[] r = ReadBytes(length);
            Position = back;
            return r;
        }

        public UInt16 ReadUInt16() {
            byte[] bytes = ReadBytes(2);
            return BitConverter.ToUInt16(bytes, 0);
        }


        //write...
        public int bitsWritten = 0;
        uint writebuffer = 0;

        /// <summary>
        ///  Reverse bit.
        /// </summary>
        public void WriteBits(int value, int num) {
            if (num == 0)
                return;

            BitArray array = new BitArray(BitConverter.GetBytes(value));

            // Each bit of value, from bit 0 upward, enters at bit 31 and pushes earlier bits down,
            // so after 32 bits the first written bit sits at bit 0.
            for (int i = 0; i < num; i++) {
                uint m = (uint)(array[i] ? Int32.MinValue : 0);
                writebuffer = (writebuffer >> 1) | m;
                bitsWritten++;

                if (bitsWritten == 32) {
                    WriteBytes(BitConverter.GetBytes(writebuffer));
                    ClearWriteBuffer();
                }
            }

        }

        /// <summary>
        /// Write bits with bit order reversed.
        /// </summary>
        public void WriteBitsBigEndian(int value, int num) {
            // Value 6 with num 3 becomes 3, writing 1,1,0, so the most significant bit goes first,
            // matching ReadBitsBigEndian.
            BitArray array = new BitArray(BitConverter.GetBytes(value));
            int rValue = GetBinaryInteger(0, array, 0, num);
            WriteBits(rValue, num);
        }


        public void WriteBit(bool bit) {
            WriteBit(bit ? 1 : 0); //only set the least significant bit, since bit stream is little endian...
        }

        public void WriteBit(int bit) {
            WriteBits(bit, 1);
        }

        void ClearWriteBuffer() {
            writebuffer = 0;
            bitsWritten = 0;
        }

        public void Flush() {
            if (bitsWritten > 0) {
                // Shifts the partial bits down so the first one is at bit 0, then writes only the
                // bytes they fill: 10 pending bits shift by 22 and write 2 bytes.
                writebuffer = writebuffer >> (32 - bitsWritten);
                byte[] bytes = BitConverter.GetBytes(writebuffer);

                int count = bitsWritten / 8;
                if (bitsWritten % 8 != 0)
                    count++;

                stream.Write(bytes, 0, count);
                ClearWriteBuffer();
            }

            stream.Flush();
        }

        /// <summary>
        /// Pending bits must be flushed before this to stay ahead of the byte.
        /// </summary>
        public void WriteByte(byte value) {
            stream.WriteByte(value);
        }

        public void WriteBytes(byte[] data) {
            stream.Write(data, 0, data.Length);
        }

        public void WriteBytes(byte[] data, int offset, int count) {
            stream.Write(data, offset, count);
        }
    }
}
