/*
 * Decodes LEAF primitives from a stream: big-endian integers, floats, length-prefixed strings,
 * arrays and blocks, and graphics values built from these. Each method advances the shared stream,
 * so callers must read fields in exactly the order they were written.
 */
using System;
using System.IO;
using System.Text;
using Obmevel.Graphics;
using Obmevel.Utils;

namespace Obmevel.Readers.LEAF
{
    internal class Reader
    {
        #region Private Fields

        private Stream _stream;

        #endregion

        #region Constructors

        public Reader(Stream stream)
        {
            _stream = stream;
        }
        #endregion

        #region Public Properties

        public Stream Stream
        {
            get { return _stream; }
        }

        #endregion

        #region Public Methods

        public int ReadByte()
        {
            // Returns -1 at the end of the stream, which Document.Load and Page.Render use as
            // their stop signal.
            return _stream.ReadByte();
        }

        public ushort ReadUShort()
        {
            uint b1, b0;

            b1 = (uint)_stream.ReadByte();
            b0 = (uint)_stream.ReadByte();

            // Big-endian: the bytes 0x01 0x02 give 258.
            return (ushort)((b1 << 8) | b0);
        }

        public short ReadShort()
        {
            uint b1, b0;

            b1 = (uint)_stream.ReadByte();
            b0 = (uint)_stream.ReadByte();

            // The bytes 0xFF 0xFF give -1, the length that ReadString, ReadUTF8String and
            // ReadFloatArray treat as null.
            return (short)((b1 << 8) | b0);
        }

        public uint ReadUInt()
        {
            uint b3, b2, b1, b0;

            b3 = (uint)_stream.ReadByte();
            b2 = (uint)_stream.ReadByte();
            b1 = (uint)_stream.ReadByte();
            b0 = (uint)_stream.ReadByte();

            return (b3 << 24) | (b2 << 16) | (b1 << 8) | b0;
        }

        public int ReadInt()
        {
            uint b3, b2, b1, b0;

            b3 = (uint)_stream.ReadByte();
            b2 = (uint)_stream.ReadByte();
            b1 = (uint)_stream.ReadByte();
            b0 = (uint)_stream.ReadByte();

            // Most significant byte first: 0x00 0x00 0x01 0x00 gives 256.
            return (int)((b3 << 24) | (b2 << 16) | (b1 << 8) | b0);
        }

        public float ReadFloat()
        {
            byte[] bytes = new byte[] { 
                (byte)_stream.ReadByte(), 
                (byte)_stream.ReadByte(), 
                (byte)_stream.ReadByte(), 
                (byte)_stream.ReadByte() 
            };

            // Unlike the integer readers, the bytes go to BitConverter in stream order, so they
            // are read in the host's byte order, least significant first on little-endian
            // machines.
            return BitConverter.ToSingle(bytes, 0);
        }

        public bool ReadBoolean()
        {
            int value = _stream.ReadByte();

            return (value != 0);
        }

        public DateTime ReadDateTime()
        {
            ulong b3 = ReadUInt();
            ulong b2 = ReadUInt();

            // Two big-endian 32-bit halves form one 64-bit value, which DateTime takes as ticks.
            return new DateTime((long)((b3 << 32) | b2));
        }

        public string ReadString()
        {
            // The length counts 16-bit characters, each stored high byte first.
            int length = ReadShort();

            if (length == -1)
            {
                return null;
            }

            CharBuffer result = new CharBuffer();

            for (int i = 0; i < length; i++)
            {
                uint b1 = (uint)_stream.ReadByte();
                uint b0 = (uint)_stream.ReadByte();

                result.Add((char)((b1 << 8) | b0));
            }

            return result.ToString();
        }

        public string ReadUTF8String()
        {
            // The length counts bytes, which are decoded as UTF-8.
            int length = ReadShort();

            if (length == -1)
            {
                return null;
            }

            byte[] bytes = new byte[length];

            _stream.Read(bytes, 0, length);

            return new string(Encoding.UTF8.GetChars(bytes));
        }

        /// <summary>
        /// Copies an int-length block into a new MemoryStream in pieces of up to 4096 bytes, and
        /// stops early if the source ends. A length of zero or less gives an empty stream. The
        /// result is left positioned at its end, so callers rewind it before use.
        /// </summary>
        public Stream ReadStream()
        {
            MemoryStream result = new MemoryStream();

            int length = ReadInt();

            byte[] buffer = new byte[4096];

            int remaining = length;

            while (remaining > 0)
            {
                int read = _stream.Read(buffer, 0, Math.Min(buffer.Length, remaining));

                if (read <= 0)
                {
                    break;
                }

                result.Write(buffer, 0, read);

                remaining -= read;
            }

            return result;
        }

        public Color ReadColor()
        {
            byte red = (byte)_stream.ReadByte();
            byte green = (byte)_stream.ReadByte();
            byte blue = (byte)_stream.ReadByte();
            byte alpha = (byte)_stream.ReadByte();

            // Channels are read in the order red, green, blue, alpha.
            return new Color(red, green, blue, alpha);
        }

        public Point ReadPoint()
        {
            float x = ReadFloat();
            float y = ReadFloat();

            return new Point(x, y);
        }

        public Rectangle ReadRectangle()
        {
            float left = ReadFloat();
            float top = ReadFloat();
            float width = ReadFloat();
            float height = ReadFloat();

            return new Rectangle(left, top, width, height);
        }

        public Matrix ReadMatrix()
        {
            float m11 = ReadFloat();
            float m12 = ReadFloat();
            float m21 = ReadFloat();
            float m22 = ReadFloat();
            float dx = ReadFloat();
            float dy = ReadFloat();

            return new Matrix(m11, m12, m21, m22, dx, dy);
        }

        public PointCollection ReadPoints()
        {
            int numItems = ReadInt();

            PointCollection result = new PointCollection();

            for (int i = 0; i < numItems; i++)
            {
                // Stops short at the end of the stream, so the result may hold fewer points than
                // the count.
                if (_stream.Position >= _stream.Length)
                {
                    break;
                }

                float x = ReadFloat();
                float y = ReadFloat();

                result.Add(x, y);
            }

            return result;
        }

        public float[] ReadFloatArray()
        {
            // The count is a 16-bit short, unlike the int count in ReadPoints. A count of -1 gives
            // null, and otherwise exactly that many floats are read.
            int length = ReadShort();

            if (length == -1)
            {
                return null;
            }

            float[] result = new float[length];

            for (int i = 0; i < length; i++)
            {
                result[i] = ReadFloat();
            }

            return result;
        }

        #endregion
    }
}
