/*
 * Holds paragraph formatting: table membership, alignment, first-line, left and right indents,
 * right-to-left direction and a Changed flag. Reset gives a left-aligned, left-to-right paragraph
 * outside any table with all indents 0. The copy constructor takes every field from its source or,
 * for null, uses Reset.
 */
namespace Obmevel.RTF
{
  public class Paragraph
  {
    private bool _inTable;
    private ParagraphAlignment _alignment;
    private int _firstIndent;
    private int _leftIndent;
    private int _rightIndent;
    private bool _changed;
    private bool _isRightToLeft;

    public Paragraph()
    {
      Reset();
    }

    public Paragraph(Paragraph value)
    {
      if (value != null)
      {
        _inTable = value.InTable;
        _alignment = value.Alignment;
        _firstIndent = value.FirstIndent;
        _leftIndent = value.LeftIndent;
        _rightIndent = value.RightIndent;
        _changed = value.Changed;
        // Reads the source's private field directly, which C# allows within the same class; the
        // result matches reading IsRightToLeft.
        _isRightToLeft = value._isRightToLeft;
      }
      else
      {
        Reset();
      }
    }

    public void Reset()
    {
      _inTable = false;
      _alignment = ParagraphAlignment.LeftAligned;
      _firstIndent = 0;
      _leftIndent = 0;
      _rightIndent = 0;
      _changed = false;
      _isRightToLeft = false;
    }

    public bool InTable
    {
      get { return _inTable; }
      set { _inTable = value; }
    }

    public ParagraphAlignment Alignment
    {
      get { return _alignment; }
      set { _alignment = value; }
    }

    /// <summary>
    /// Indents are stored as given; nothing ties FirstIndent to LeftIndent, and negative values are
    /// kept too.
    /// </summary>
    public int FirstIndent
    {
      get { return _firstIndent; }
      set { _firstIndent = value; }
    }

    public int LeftIndent
    {
      get { return _leftIndent; }
      set { _leftIndent = value; }
    }

    public int RightIndent
    {
      get { return _rightIndent; }
      set { _rightIndent = value; }
    }

    public bool Changed
    {
      get { return _changed; }
      set { _changed = value; }
    }

    public bool IsRightToLeft
    {
      get { return _isRightToLeft; }
      set { _isRightToLeft = value; }
    }
  }
}
