namespace Obmevel.TTF
{
  /// <summary>
  /// Defines <b>Loca</b> class.
  /// </summary>
  internal class Loca
  {
    // properties

    #region Short

    /// <summary>
    /// Gets or sets table data format flag.
    /// </summary>
    public bool Short
    {
      get
      {
        return _short;
      }
      set
      {
        _short = value;
      }
    }

    #endregion

    #region Length

    /// <summary>
    /// Gets or sets table length.
    /// </summary>
    public ushort Length
    {
      get
      {
        return _length;
      }
      set
      {
        _length = value;
      }
    }

    #endregion

    #region Offsets

    /// <summary>
    /// Gets table offsets.
    /// </summary>
    public uint[] Offsets
    {
      get
      {
        return _offsets;
      }
    }

    #endregion

    // methods

    #region Load

    /// <summary>
    /// Loads table data from underlying reader stream.
    /// </summary>
    /// <param name="reader">underlying reader stream</param>
    public void Load(Reader reader)
    {
      // With Length 0 no array is created and Offsets keeps its earlier value, which is null on a
      // new instance. Set Short and Length before calling Load.
      if (_length > 0)
      {
        _offsets = new uint[_length];
      }

      if (_short)
      {
        for (int i = 0; i < _length; i++)
        {
          // The short format stores each offset halved in 16 bits. A stored 0x1234 means offset
          // 0x2468, and the largest reachable offset is 131070.
          _offsets[i] = reader.ReadUShort() * 2u;
        }
        return;
      }

      for (int i = 0; i < _length; i++)
      {
        _offsets[i] = reader.ReadUInt();
      }
    }
    #endregion

    // fields

    private bool _short;
    private ushort _length;
    private uint[] _offsets;
  }
}
