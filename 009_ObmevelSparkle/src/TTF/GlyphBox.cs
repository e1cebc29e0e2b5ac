namespace Obmevel.Sparkle.TTF
{
  /// <summary>
  /// Defines <b>GlyphBox</b> class.
  /// </summary>
  internal class GlyphBox
  {
    // constructors

    #region GlyphBox

    /// <summary>
    /// Defines <b>GlyphBox</b> constructor.
    /// </summary>
    /// <param name="minX">glyph box min x</param>
    /// <param name="minY">glyph box min y</param>
    /// <param name="maxX">glyph box max x</param>
    /// <param name="maxY">glyph box max y</param>
    public GlyphBox(short minX, short minY, short maxX, short maxY)
    {
      // Edges are stored as given, in font units. Nothing checks that min is at or below max, and
      // each setter changes one edge alone.
      _minX = minX;
      _minY = minY;
      _maxX = maxX;
      _maxY = maxY;
    }

    #endregion

    // properties

    #region MinX

    /// <summary>
    /// Gets or sets glyph box min x.
    /// </summary>
    public short MinX
    {
      get
      {
        return _minX;
      }
      set
      {
        _minX = value;
      }
    }

    #endregion

    #region MinY

    /// <summary>
    /// Gets or sets glyph box min y.
    /// </summary>
    public short MinY
    {
      get
      {
        return _minY;
      }
      set
      {
        _minY = value;
      }
    }

    #endregion

    #region MaxX

    /// <summary>
    /// Gets or sets glyph box max x.
    /// </summary>
    public short MaxX
    {
      get
      {
        return _maxX;
      }
      set
      {
        _maxX = value;
      }
    }

    #endregion

    #region MaxY

    /// <summary>
    /// Gets or sets glyph box max y.
    /// </summary>
    public short MaxY
    {
      get
      {
        return _maxY;
      }
      set
      {
        _maxY = value;
      }
    }

    #endregion

    // fields

    private short _minX;
    private short _minY;
    private short _maxX;
    private short _maxY;
  }
}
