/*
 * Reads little-endian integers, colors and byte blocks from a metafile stream; every multi-byte
 * value has its low byte first.
 */
using System.IO;
using Obmevel.Graphics;

namespace Obmevel.WMF
{
    internal class Reader
    {
        #region Fields

        private Stream _stream;

        #endregion

        #region Constructor

        public Reader(Stream stream)
        {
            _stream = stream;
        }

        #endregion

        #region Properties

        public Stream Stream
        {
            get { return _stream; }
        }

        #endregion

        #region Reader

        public int ReadByte()
        {
            return _stream.ReadByte();
        }
        public byte[] ReadBlock(int size)
        {
            byte[] buffer = new byte[size];
            ReadBlock(buffer, 0, size);
            return buffer;
        }
        public void ReadBlock(byte[] buffer)
        {
            ReadBlock(buffer, 0, buffer.Length);
        }
        public void ReadBlock(byte[] buffer, int size)
        {
            ReadBlock(buffer, 0, size);
        }
        /// <summary>
        /// Loops because a single Stream.Read may return fewer bytes than requested. It stops early
        /// at end of stream and leaves the rest of the buffer as it was, so ReadBlock(int) then
        /// returns trailing zeros.
        /// </summary>
        public void ReadBlock(byte[] buffer, int offset, int size)
        {
            while (size > 0)
            {
                int read = _stream.Read(buffer, offset, size);
                if (read <= 0)
                    break;
                offset += read;
                size -= read;
            }
        }

        public ushort ReadUShort()
        {
            int w1 = _stream.ReadByte();
            int w2 = _stream.ReadByte();
            // The second byte is the high byte: bytes 0x34 then 0x12 give 0x1234.
            return (ushort)((w2 << 8) | w1);
        }
        public short ReadShort()
        {
            int w1 = _stream.ReadByte();
            int w2 = _stream.ReadByte();
            // Same layout as ReadUShort, but the cast keeps the sign, so bytes 0xFF 0xFF give -1.
            return (short)((w2 << 8) | w1);
        }
        public uint ReadUInt()
        {
            int w1 = _stream.ReadByte();
            int w2 = _stream.ReadByte();
            int w3 = _stream.ReadByte();
            int w4 = _stream.ReadByte();
            w2 <<= 8;
            w3 <<= 16;
            w4 <<= 24;
            return (uint)(w4 | w3 | w2 | w1);
        }
        public int ReadInt()
        {
            int w1 = _stream.ReadByte();
            int w2 = _stream.ReadByte();
            int w3 = _stream.ReadByte();
            int w4 = _stream.ReadByte();
            w2 <<= 8;
            w3 <<= 16;
            w4 <<= 24;
            // The fourth byte lands in the sign bit, so bytes 0x00 0x00 0x00 0x80 give
            // int.MinValue.
            return w4 | w3 | w2 | w1;
        }

        /// <summary>
        /// Reads red, green and blue, then skips one ignored byte through Position, which needs a
        /// seekable stream. ReadBGRColor below reads the same four bytes with blue first.
        /// </summary>
        public Color ReadRGBColor()
        {
            byte r = (byte)_stream.ReadByte();
            byte g = (byte)_stream.ReadByte();
            byte b = (byte)_stream.ReadByte();
            _stream.Position += 1; // reserved
            return new Color(r, g, b);
        }
        public Color ReadBGRColor()
        {
            byte b = (byte)_stream.ReadByte();
            byte g = (byte)_stream.ReadByte();
            byte r = (byte)_stream.ReadByte();
            _stream.Position += 1; // reserved
            return new Color(r, g, b);
        }

        #endregion
    }
}
