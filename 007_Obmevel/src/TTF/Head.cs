using System;

namespace Obmevel.TTF
{
  /// <summary>
  /// Defines <b>Head</b> class.
  /// </summary>
  internal class Head
  {
    /// <summary>
    /// Defines <b>Head</b> constructor.
    /// </summary>
    public Head()
    {
      // Each date takes two words; both are zero until Load.
      _created = new uint[2];
      _modified = new uint[2];
    }

    // properties

    #region Version

    /// <summary>
    /// Gets version.
    /// </summary>
    public int Version
    {
      get
      {
        return _version;
      }
    }

    #endregion

    #region FontRevision

    /// <summary>
    /// Gets font revision.
    /// </summary>
    public int FontRevision
    {
      get
      {
        return _fontRevision;
      }
    }

    #endregion

    #region CheckSumAdjustment

    /// <summary>
    /// Gets check sum adjustment.
    /// </summary>
    public uint CheckSumAdjustment
    {
      get
      {
        return _checkSumAdjustment;
      }
    }

    #endregion

    #region MagicNumber

    /// <summary>
    /// Gets magic number.
    /// </summary>
    public uint MagicNumber
    {
      get
      {
        return _magicNumber;
      }
    }

    #endregion

    #region Flags

    /// <summary>
    /// Gets flags.
    /// </summary>
    public ushort Flags
    {
      get
      {
        return _flags;
      }
    }

    #endregion

    #region UnitsPerEm

    /// <summary>
    /// Gets units per EM.
    /// </summary>
    public ushort UnitsPerEm
    {
      get
      {
        return _unitsPerEm;
      }
    }

    #endregion

    #region Created

    /// <summary>
    /// Gets created.
    /// </summary>
    public uint[] Created
    {
      get
      {
        return _created;
      }
    }

    #endregion

    #region Modified

    /// <summary>
    /// Gets modified.
    /// </summary>
    public uint[] Modified
    {
      get
      {
        return _modified;
      }
    }

    #endregion

    #region XMin

    /// <summary>
    /// Gets x min.
    /// </summary>
    public short XMin
    {
      get
      {
        return _xMin;
      }
    }

    #endregion

    #region YMin

    /// <summary>
    /// Gets y min.
    /// </summary>
    public short YMin
    {
      get
      {
        return _yMin;
      }
    }

    #endregion

    #region XMax

    /// <summary>
    /// Gets x max.
    /// </summary>
    public short XMax
    {
      get
      {
        return _xMax;
      }
    }

    #endregion

    #region YMax

    /// <summary>
    /// Gets y max.
    /// </summary>
    public short YMax
    {
      get
      {
        return _yMax;
      }
    }

    #endregion

    #region MacStyle

    /// <summary>
    /// Gets mac style.
    /// </summary>
    public ushort MacStyle
    {
      get
      {
        return _macStyle;
      }
    }

    #endregion

    #region LowestRecPPEM

    /// <summary>
    /// Gets lowest recommended pixels per EM.
    /// </summary>
    public ushort LowestRecPPEM
    {
      get
      {
        return _lowestRecPPEM;
      }
    }

    #endregion

    #region FontDirectionHint

    /// <summary>
    /// Gets font direction hint.
    /// </summary>
    public short FontDirectionHint
    {
      get
      {
        return _fontDirectionHint;
      }
    }

    #endregion

    #region IndexToLocFormat

    /// <summary>
    /// Gets index to loc format. 0 for short offsets, 1 for long.
    /// </summary>
    public short IndexToLocFormat
    {
      get
      {
        return _indexToLocFormat;
      }
    }

    #endregion

    #region GlyphDataFormat

    /// <summary>
    /// Gets glyph data format.
    /// </summary>
    public short GlyphDataFormat
    {
      get
      {
        return _glyphDataFormat;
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
      // Fields are read in the fixed order of the TrueType head table, 54 bytes from version to
      // glyphDataFormat. Version and font revision are 16.16 fixed values kept as raw ints, so 1.0
      // reads as 0x00010000.
      _version = reader.ReadInt();
      _fontRevision = reader.ReadInt();
      _checkSumAdjustment = reader.ReadUInt();
      _magicNumber = reader.ReadUInt();
      _flags = reader.ReadUShort();
      _unitsPerEm = reader.ReadUShort();
      // Each date is a 64-bit big-endian value. The high word is read first and stored at index 1;
      // the low word goes to index 0.
      _created[1] = reader.ReadUInt();
      _created[0] = reader.ReadUInt();
      _modified[1] = reader.ReadUInt();
      _modified[0] = reader.ReadUInt();
      _xMin = reader.ReadShort();
      _yMin = reader.ReadShort();
      _xMax = reader.ReadShort();
      _yMax = reader.ReadShort();
      _macStyle = reader.ReadUShort();
      _lowestRecPPEM = reader.ReadUShort();
      _fontDirectionHint = reader.ReadShort();
      // 0 means loca offsets are stored halved in 16 bits, the form Loca reads when Short is set.
      // 1 means 32-bit offsets.
      _indexToLocFormat = reader.ReadShort();
      _glyphDataFormat = reader.ReadShort();
    }

    #endregion

    // fields

    private int _version;
    private int _fontRevision;
    private uint _checkSumAdjustment;
    private uint _magicNumber;
    private ushort _flags;
    private ushort _unitsPerEm;
    private uint[] _created;
    private uint[] _modified;
    private short _xMin;
    private short _yMin;
    private short _xMax;
    private short _yMax;
    private ushort _macStyle;
    private ushort _lowestRecPPEM;
    private short _fontDirectionHint;
    private short _indexToLocFormat;
    private short _glyphDataFormat;
  }
}
