/*
 * Serializes primitive values, strings, streams and graphics values into a MemoryStream supplied
 * by the caller. Integers are written most significant byte first, and variable-length data gets a
 * count in front of it. The composite overloads (point, rectangle, matrix, point list, float
 * array) are built from the scalar overloads, so their byte layout depends on which overload each
 * field's type selects. Nothing is buffered: each call appends at the stream's current position.
 */
using System;
using System.IO;
using System.Text;

using Obmevel.Graphics;

namespace Obmevel.LEAF
{
    internal class Writer
    {
        /// <summary>
        /// Set only by the constructor; every Write appends to this stream.
        /// </summary>
        private MemoryStream _stream = null;

        public Writer(MemoryStream stream)
        {
            _stream = stream;
        }

        public MemoryStream Stream
        {
            get { return _stream; }
        }

        public void Write(Byte b)
        {
            _stream.WriteByte(b);
        }

        /// <summary>
        /// Big-endian: 0x1234 is written as 0x12 then 0x34.
        /// </summary>
        public void Write(UInt16 value)
        {
            Byte h = (Byte)(value >> (8));
            Byte l = (Byte)value;
            _stream.WriteByte(h);
            _stream.WriteByte(l);
        }

        /// <summary>
        /// Same layout as the unsigned form, so -1 becomes 0xFF 0xFF.
        /// </summary>
        public void Write(Int16 value)
        {
            Byte h = (Byte)(value >> (8));
            Byte l = (Byte)value;
            _stream.WriteByte(h);
            _stream.WriteByte(l);
        }

        /// <summary>
        /// Big-endian: 0x12345678 is written as 12 34 56 78.
        /// </summary>
        public void Write(UInt32 value)
        {
            Byte a = (Byte)(value >> (24));
            Byte b = (Byte)(value >> (16));
            Byte c = (Byte)(value >> (8));
            Byte d = (Byte)value;
            _stream.WriteByte(a);
            _stream.WriteByte(b);
            _stream.WriteByte(c);
            _stream.WriteByte(d);
        }

        public void Write(Int32 value)
        {
            Byte a = (Byte)(value >> (24));
            Byte b = (Byte)(value >> (16));
            Byte c = (Byte)(value >> (8));
            Byte d = (Byte)value;
            _stream.WriteByte(a);
            _stream.WriteByte(b);
            _stream.WriteByte(c);
            _stream.WriteByte(d);
        }

        public void Write(Single value)
        {
            // BitConverter returns bytes in the machine's own order, so this layout follows the
            // host rather than the big-endian order of the integer overloads.
            Byte[] bytes = BitConverter.GetBytes(value);
            _stream.WriteByte(bytes[0]);
            _stream.WriteByte(bytes[1]);
            _stream.WriteByte(bytes[2]);
            _stream.WriteByte(bytes[3]);
        }

        public void Write(Boolean value)
        {
            if (value)
            {
                _stream.WriteByte(1);
                return;
            }

            _stream.WriteByte(0);
        }

        public void Write(DateTime value)
        {
            // The 64-bit Ticks go out as two big-endian 32-bit halves, high half first, which is
            // the same as eight big-endian bytes; Kind is not written.
            this.Write((UInt32)(value.Ticks >> (32)));
            this.Write((UInt32)value.Ticks);
        }

        public void Write(String text)
        {
            this.Write(text, null);
        }

        /// <summary>
        /// A null text is written as a length of -1. Without an encoding, the length counts chars
        /// and each UTF-16 code unit follows as two big-endian bytes, so "Hi" gives 00 02 00 48 00
        /// 69. With an encoding, the length counts the encoded bytes instead.
        /// </summary>
        public void Write(String text, System.Text.Encoding encoding)
        {
            if (text == null)
            {
                this.Write((Int16)(-1));
                return;
            }

            if (encoding == null)
            {
                this.Write((Int16)(text.Length));
                String s = text;
                for (Int32 i = 0; i < s.Length; i++)
                {
	                Char c = s[i];
                    Byte h = (Byte)(c >> (8));
                    Byte l = (Byte)c;
                    _stream.WriteByte(h);
                    _stream.WriteByte(l);
                }
                return;
            }

            Byte[] bytes = encoding.GetBytes(text);
            this.Write((Int16)(bytes.Length));
            this.Write(bytes);
        }

        public void Write(Byte[] buffer)
        {
            _stream.Write(buffer, 0, buffer.Length);
        }

        public void Write(Stream stream)
        {
            // The prefix is the whole stream length, but bytes are copied from the current
            // position to the end, so the source must be at position 0 for the prefix to match.
            this.Write((Int32)stream.Length);
            while (true)
            {
                Int32 i = stream.ReadByte();
                if (i == -1) break;
                _stream.WriteByte((Byte)i);
            }
        }

        public void Write(Color color)
        {
            // Alpha first, then red, green and blue, one byte each.
            _stream.WriteByte(color.A);
            _stream.WriteByte(color.R);
            _stream.WriteByte(color.G);
            _stream.WriteByte(color.B);
        }

        public void Write(Point point)
        {
            this.Write(point.X);
            this.Write(point.Y);
        }

        public void Write(Rectangle rectangle)
        {
            this.Write(rectangle.X);
            this.Write(rectangle.Y);
            this.Write(rectangle.Width);
            this.Write(rectangle.Height);
        }

        public void Write(Matrix matrix)
        {
            this.Write(matrix.M11);
            this.Write(matrix.M12);
            this.Write(matrix.M21);
            this.Write(matrix.M22);
            this.Write(matrix.OffsetX);
            this.Write(matrix.OffsetY);
        }

        public void Write(PointCollection points)
        {
            // The count comes first, then each point's X and Y, the same layout as the Point
            // overload.
            this.Write(points.Count);
            foreach (Point item in points)
            {
                this.Write(item.X);
                this.Write(item.Y);
            }
        }

        public void Write(Single[] array)
        {
            if (array == null)
            {
                // A null array is marked by -1, as in the string overload, so a reader can tell it
                // apart from an empty array with length 0.
                this.Write((Int16)(-1));
                return;
            }

            this.Write((Int16)(array.Length));
            foreach (Single item in array)
            {
                this.Write(item);
            }
        }
    }
}
