using System.IO;

using Obmevel.Graphics;

namespace Obmevel.TTF
{
	/// <summary>
	/// Defines <b>Reader</b> class.
	/// </summary>
	internal class Reader
	{
		/// <summary>
		/// Defines <b>Reader</b> constructor.
		/// </summary>
		/// <param name="stream">reader stream</param>
    public Reader(Stream stream)
    {
      _stream = stream;
    }

    // properties

    #region Stream

    /// <summary>
    /// Gets text reader stream.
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

    #region NextByte

    /// <summary>
    /// Reads next byte up to 8 bits from underlying stream.
    /// </summary>
    /// <returns>up to 8-bit unsigned integer</returns>
    public int ReadByte()
    {
      // Returns -1 at end of stream, as Stream.ReadByte does, so the result is not always a byte
      // value.
      return _stream.ReadByte();
    }

    #endregion

    #region ReadBlock

    /// <summary>
    /// Reads next block of data of specified size from underlying stream.
    /// </summary>
    /// <param name="size">size of data block</param>
    /// <returns>data block</returns>
    public byte[] ReadBlock(int size)
    {
      // Each call returns a new buffer, zero-filled before the read.
      byte[] buffer = new byte[size];
      ReadBlock(buffer, 0, size);
      return buffer;
    }

    /// <summary>
    /// Reads next block of data from underlying stream.
    /// </summary>
    /// <param name="buffer">data block</param>
    public void ReadBlock(byte[] buffer)
    {
      ReadBlock(buffer, 0, buffer.Length);
    }

    /// <summary>
    /// Reads next block of data of specified size from underlying stream.
    /// </summary>
    /// <param name="buffer">data block</param>
    /// <param name="size">size of data block</param>
    public void ReadBlock(byte[] buffer, int size)
    {
      ReadBlock(buffer, 0, size);
    }

    /// <summary>
    /// Reads next block of data with specified offset and size from underlying stream.
    /// </summary>
    /// <param name="buffer">data block</param>
    /// <param name="offset">data block offset</param>
    /// <param name="size">size of data block</param>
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

    #endregion

    #region ReadUShort

    /// <summary>
    /// Reads next 16-bit unsigned integer from underlying reader stream.
    /// </summary>
    /// <returns>16-bit unsigned integer</returns>
    public ushort ReadUShort()
    {
      // Big-endian, first byte high. Bytes 0x12 and 0x34 give 0x1234.
      int b0 = _stream.ReadByte();
      int b1 = _stream.ReadByte();
      b0 <<= 8;
      return (ushort)(b0 | b1);
    }

		/// <summary>
		/// Reads next 16-bit signed integer from underlying reader stream.
		/// </summary>
		/// <returns>16-bit signed integer</returns>
		public short ReadShort()
		{
			// The cast to short keeps 16 bits, so bit 15 becomes the sign. Bytes 0xFF and 0xFE
			// give -2.
			int b0 = _stream.ReadByte();
			int b1 = _stream.ReadByte();
			b0 <<= 8;
			return (short)(b0 | b1);
		}

		#endregion

		#region ReadUInt
		
		/// <summary>
		/// Reads next 32-bit unsigned integer from underlying reader stream.
		/// </summary>
		/// <returns>32-bit unsigned integer</returns>
		public uint ReadUInt()
		{
      // A first byte of 0x80 or more makes b0 << 24 negative as an int. The cast to uint keeps the
      // bit pattern, so bytes FF 00 00 00 give 0xFF000000.
      int b0 = _stream.ReadByte();
      int b1 = _stream.ReadByte();
      int b2 = _stream.ReadByte();
      int b3 = _stream.ReadByte();
      b0 <<= 24;
      b1 <<= 16;
      b2 <<= 8;
      return (uint)(b0 | b1 | b2 | b3);
    }

    /// <summary>
    /// Reads next 32-bit signed integer from underlying reader stream.
    /// </summary>
    /// <returns>32-bit signed integer</returns>
    public int ReadInt()
		{
			// Same layout as ReadUInt but the result stays signed, so four 0xFF bytes give -1.
			int b0 = _stream.ReadByte();
      int b1 = _stream.ReadByte();
      int b2 = _stream.ReadByte();
      int b3 = _stream.ReadByte();
      b0 <<= 24;
      b1 <<= 16;
      b2 <<= 8;
      return b0 | b1 | b2 | b3;
    }
		
		#endregion

    // fields

    private Stream _stream;
	}
}
