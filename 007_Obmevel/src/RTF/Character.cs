/*
 * Holds the character formatting in effect at one point: six on/off styles plus font, font size,
 * colour and background colour indices, where -1 means no value set. The copy constructor takes
 * every field from its source, Changed included, and a null source gives the same defaults as
 * Reset. Changed carries no logic here and is only stored and returned.
 */
namespace Obmevel.RTF
{
  public class Character
  {
    private bool _bold;
    private bool _italic;
    private bool _underline;
    private bool _capital;
    private bool _subscript;
    private bool _superscript;
    /// <summary>
    /// Reset sets all four index fields to -1, so a check for a set value must test against -1, not
    /// 0.
    /// </summary>
    private int _fontIndex;
    private int _fontSize;
    private int _colorIndex;
    private int _backColorIndex;
    bool _changed;

    public Character()
    {
      Reset();
    }

    public Character(Character value)
    {
      if (value != null)
      {
        _bold = value.Bold;
        _italic = value.Italic;
        _underline = value.Underline;
        _capital = value.Capital;
        _subscript = value.Subscript;
        _superscript = value.Superscript;
        _fontIndex = value.FontIndex;
        _fontSize = value.FontSize;
        _colorIndex = value.ColorIndex;
        _backColorIndex = value.BackColorIndex;
        _changed = value.Changed;
      }
      else
      {
        Reset();
      }
    }

    public void Reset()
    {
      _bold = false;
      _italic = false;
      _underline = false;
      _capital = false;
      _subscript = false;
      _superscript = false;
      _fontIndex = -1;
      _fontSize = -1;
      _colorIndex = -1;
      _backColorIndex = -1;
      // Reset also clears Changed, so a reset object reads as unchanged.
      _changed = false;  
    }

    public bool Bold
    {
      get { return _bold; }
      set { _bold = value; }
    }

    public bool Italic
    {
      get { return _italic; }
      set { _italic = value; }
    }

    public bool Underline
    {
      get { return _underline; }
      set { _underline = value; }
    }

    public bool Capital
    {
      get { return _capital; }
      set { _capital = value; }
    }

    public bool Subscript
    {
      get { return _subscript; }
      set { _subscript = value; }
    }

    public bool Superscript
    {
      get { return _superscript; }
      set { _superscript = value; }
    }

    public int FontIndex
    {
      get { return _fontIndex; }
      set { _fontIndex = value; }
    }

    public int FontSize
    {
      get { return _fontSize; }
      set { _fontSize = value; }
    }

    public int ColorIndex
    {
      get { return _colorIndex; }
      set { _colorIndex = value; }
    }

    public int BackColorIndex
    {
      get { return _backColorIndex; }
      set { _backColorIndex = value; }
    }

    public bool Changed
    {
      get { return _changed; }
      set { _changed = value; }
    }
  }
}
