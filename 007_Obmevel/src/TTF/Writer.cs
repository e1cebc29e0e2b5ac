using System.IO;

using Obmevel.Graphics;

namespace Obmevel.TTF
{
	/// <summary>
	/// Defines <b>Writer</b> class.
	/// </summary>
	internal class Writer
	{
		/// <summary>
		/// Defines <b>Writer</b> constructor.
		/// </summary>
		/// <param name="stream">writer stream</param>
		public Writer(Stream stream)
		{
			_stream = stream;
		}

		// properties

    #region Stream

    /// <summary>
    /// Gets text writer stream.
    /// </summary>
    public Stream Stream
    {
      get
      {
        return _stream;
      }
    }

    #endregion

		// methods

    #region nextByte

    /// <summary>
    /// Writes next byte to underlying stream.
    /// </summary>
    /// <param name="b">up to 8-bit unsigned integer</param>
		public void WriteByte(byte b)
		{
			_stream.WriteByte(b);
		}

    #endregion

    #region WriteBlock

    /// <summary>
    /// Writes next block of data to underlying stream.
    /// </summary>
    /// <param name="buffer">data block</param>
    public void WriteBlock(byte[] buffer)
    {
      // The whole array is written, so a zero-length buffer writes nothing.
      _stream.Write(buffer, 0, buffer.Length);
    }

    /// <summary>
    /// Writes next block of data of specified size to underlying stream.
    /// </summary>
    /// <param name="buffer">data block</param>
    /// <param name="size">size of data block</param>
    public void WriteBlock(byte[] buffer, int size)
    {
      _stream.Write(buffer, 0, size);
    }

 		/// <summary>
		/// Writes next block of data with specified offset and size to underlying stream.
		/// </summary>
    /// <param name="buffer">data block</param>
    /// <param name="offset">data block offset</param>
    /// <param name="size">size of data block</param>
    public void WriteBlock(byte[] buffer, int offset, int size)
    {
      _stream.Write(buffer, offset, size);
    }

		#endregion

		#region WriteUShort

		/// <summary>
		/// Writes next 16-bit unsigned integer to underlying writer stream.
		/// </summary>
    /// <param name="value">16-bit unsigned integer</param>
		public void WriteUShort(ushort value)
		{
			// Big-endian order, high byte first. The byte cast keeps only the low 8 bits, so
			// 0x1234 writes 0x12 then 0x34.
			byte b0 = (byte)(value >> 8);
			byte b1 = (byte)value;
			_stream.WriteByte(b0);
			_stream.WriteByte(b1);
		}

		/// <summary>
		/// Writes next 16-bit signed integer to underlying writer stream.
		/// </summary>		
		/// <param name="value">16-bit signed integer</param>
		public void WriteShort(short value)
		{
			// The shift keeps the sign, so a negative value is written as its two's-complement
			// bytes. For example, -2 writes 0xFF then 0xFE, the same pair that WriteUShort(0xFFFE)
			// writes.
			byte b0 = (byte)(value >> 8);
			byte b1 = (byte)value;
			_stream.WriteByte(b0);
			_stream.WriteByte(b1);
		}

		#endregion

		#region WriteUInt

    /// <summary>
    /// Writes next 32-bit unsigned integer to underlying writer stream.
    /// </summary>
    /// <param name="value">32-bit unsigned integer</param>
    public void WriteUInt(uint value)
    {
      // Most significant byte first, the same layout ReadUInt expects. 0x01020304 writes 01 02 03
      // 04.
      byte b0 = (byte)(value >> 24);
      byte b1 = (byte)(value >> 16);
      byte b2 = (byte)(value >> 8);
      byte b3 = (byte)value;
      _stream.WriteByte(b0);
      _stream.WriteByte(b1);
      _stream.WriteByte(b2);
      _stream.WriteByte(b3);
    }

		/// <summary>
		/// Writes next 32-bit signed integer to underlying writer stream.
		/// </summary>
    /// <param name="value">32-bit signed integer</param>
    public void WriteInt(int value)
		{
      // Same byte layout as WriteUInt. -1 writes four 0xFF bytes.
      byte b0 = (byte)(value >> 24);
      byte b1 = (byte)(value >> 16);
      byte b2 = (byte)(value >> 8);
      byte b3 = (byte)value;
      _stream.WriteByte(b0);
      _stream.WriteByte(b1);
      _stream.WriteByte(b2);
      _stream.WriteByte(b3);
    }

		#endregion

    // fields

    private Stream _stream;
	}
}
