using Obmevel.Utils;

namespace Obmevel.PDF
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
    public Writer(System.IO.Stream stream)
    {
      _stream = stream;
      // Starts in Default format, which writes bytes as given.
      _format = StreamFormat.Default;
    }

    // properties

    #region Stream

    /// <summary>
    /// Gets writer stream.
    /// </summary>
    public System.IO.Stream Stream
    {
      get
      {
        return _stream;
      }
    }

    #endregion

    #region Counter

    /// <summary>
    /// Gets number of bytes written.
    /// </summary>
    public int Counter
    {
      get
      {
        return _counter;
      }
    }

    #endregion

    #region Encryptor

    /// <summary>
    /// Gets or sets encryptor.
    /// </summary>
    public Encryptor Encryptor
    {
      get
      {
        return _encryptor;
      }
      set
      {
        _encryptor = value;
      }
    }

    #endregion

    #region Format

    /// <summary>
    /// Gets or sets output format.
    /// </summary>
    public StreamFormat Format
    {
      get
      {
        return _format;
      }
      set
      {
        _format = value;
      }
    }

    #endregion

    #region Unicode

    /// <summary>
    /// Gets or sets a value that indicates whether characters are written as two bytes.
    /// </summary>
    public bool Unicode
    {
      get
      {
        return _unicode;
      }
      set
      {
        _unicode = value;
      }
    }

    #endregion

    // methods

    #region Write

    /// <summary>
    /// Writes byte in current output format.
    /// </summary>
    /// <param name="b">byte to write</param>
    public void Write(byte b)
    {
      // Counter counts the bytes that reach the stream. Hex adds two per input byte, and Escape
      // adds one or two.
      switch (_format)
      {
        case StreamFormat.Hex:
          // High nibble first: 0xA5 writes HexDigits[10] then HexDigits[5].
          byte high = (byte)Defs.HexDigits[b >> 4];
          byte low = (byte)Defs.HexDigits[b & 15];
          _stream.WriteByte(high);
          _counter++;
          _stream.WriteByte(low);
          _counter++;
          return;

        case StreamFormat.Escape:
          // Bytes 40, 41 and 92 are preceded by a byte 92; every other byte passes through alone.
          if (b == 40 || b == 41 || b == 92)
          {
            _stream.WriteByte((byte)92);
            _counter++;
          }
          _stream.WriteByte(b);
          _counter++;
          return;

        default:
          _stream.WriteByte(b);
          _counter++;
          return;
      }
    }

    /// <summary>
    /// Writes bytes in current output format.
    /// </summary>
    /// <param name="buffer">bytes to write</param>
    public void Write(byte[] buffer)
    {
      foreach (byte b in buffer)
      {
        Write(b);
      }
    }

    /// <summary>
    /// Writes remaining content of specified stream in current output format.
    /// </summary>
    /// <param name="stream">source stream</param>
    public void Write(System.IO.Stream stream)
    {
      // Consumes the source from its current position to its end.
      int b = stream.ReadByte();
      while (b != -1)
      {
        Write((byte)b);
        b = stream.ReadByte();
      }
    }

    /// <summary>
    /// Writes character.
    /// </summary>
    /// <param name="ch">character to write</param>
    public void Write(char ch)
    {
      if (_unicode)
      {
        // Unicode mode writes the high byte, then the low byte, and both go through the current
        // format.
        Write((byte)(ch >> 8));
        Write((byte)ch);
        return;
      }

      // Outside Unicode mode only the low 8 bits are kept, so a char above 255 loses its high
      // byte.
      Write((byte)ch);
    }

    /// <summary>
    /// Writes characters.
    /// </summary>
    /// <param name="text">characters to write</param>
    public void Write(char[] text)
    {
      foreach (char ch in text)
      {
        Write(ch);
      }
    }

    /// <summary>
    /// Writes text.
    /// </summary>
    /// <param name="text">text to write</param>
    public void Write(string text)
    {
      foreach (char ch in text)
      {
        Write(ch);
      }
    }

    /// <summary>
    /// Writes 32-bit integer as text.
    /// </summary>
    /// <param name="value">value to write</param>
    public void Write(int value)
    {
      Write(value.ToString());
    }

    /// <summary>
    /// Writes 64-bit integer as text.
    /// </summary>
    /// <param name="value">value to write</param>
    public void Write(long value)
    {
      Write(value.ToString());
    }

    /// <summary>
    /// Writes 64-bit unsigned integer as text.
    /// </summary>
    /// <param name="value">value to write</param>
    public void Write(ulong value)
    {
      Write(value.ToString());
    }

    /// <summary>
    /// Writes floating point value as text.
    /// </summary>
    /// <param name="value">value to write</param>
    public void Write(float value)
    {
      Write(Converter.ToString(value, 3));
    }

    /// <summary>
    /// Writes boolean value as text.
    /// </summary>
    /// <param name="value">value to write</param>
    public void Write(bool value)
    {
      if (value)
      {
        Write("true");
        return;
      }

      Write("false");
    }

    #endregion

    #region WriteUnchecked

    /// <summary>
    /// Writes bytes as they are.
    /// </summary>
    /// <param name="buffer">bytes to write</param>
    public void WriteUnchecked(byte[] buffer)
    {
      // Bypasses Format and Unicode. An empty buffer writes nothing and leaves Counter unchanged.
      if (buffer.Length > 0)
      {
        _stream.Write(buffer, 0, buffer.Length);
        _counter += buffer.Length;
      }
    }

    /// <summary>
    /// Writes remaining content of specified stream as it is.
    /// </summary>
    /// <param name="stream">source stream</param>
    public void WriteUnchecked(System.IO.Stream stream)
    {
      // Raw copy byte by byte from the source's current position, with Counter kept in step.
      for (int b = stream.ReadByte(); b != -1; b = stream.ReadByte())
      {
        _stream.WriteByte((byte)b);
        _counter++;
      }
    }

    #endregion

    // fields

    private System.IO.Stream _stream;
    private int _counter;
    /// <summary>
    /// This writer never applies the encryptor itself; Stream.Write reads it to encrypt stream
    /// content.
    /// </summary>
    private Encryptor _encryptor;
    private StreamFormat _format;
    private bool _unicode;
  }
}
