/*
 * Holds page setup for a whole document: tab width, paper size, four margins and an orientation
 * flag. Reset restores fixed defaults and clears Changed, and the copy constructor copies every
 * field from its source or falls back to Reset when given null. No property checks its value, so
 * margins larger than the paper are stored as given.
 */
namespace Obmevel.RTF
{
  public class Document
  {
    private int _tabWidth;
    private int _paperWidth;
    private int _paperHeight;
    private int _leftMargin;
    private int _topMargin;
    private int _rightMargin;
    private int _bottomMargin;
    private bool _landscape;
    private bool _changed;

    public Document()
    {
      Reset();
    }

    public Document(Document value)
    {
      if (value != null)
      {
        _tabWidth = value.TabWidth;
        _paperWidth = value.PaperWidth;
        _paperHeight = value.PaperHeight;
        _leftMargin = value.LeftMargin;
        _topMargin = value.TopMargin;
        _rightMargin = value.RightMargin;
        _bottomMargin = value.BottomMargin;
        _landscape = value.Landscape;
        _changed = value.Changed;
      }
      else
      {
        Reset();
      }
    }

    public void Reset()
    {
      // With these defaults the width left between the margins is 12240 - 1800 - 1800 = 8640 and
      // the height is 15840 - 1440 - 1440 = 12960.
      _tabWidth = 720;
      _paperWidth = 12240;
      _paperHeight = 15840;
      _leftMargin = 1800;
      _topMargin = 1440;
      _rightMargin = 1800;
      _bottomMargin = 1440;
      // Landscape false goes with a width below the height; setting the flag does not swap
      // PaperWidth and PaperHeight.
      _landscape = false;
      _changed = false;
    }

    public int TabWidth
    {
      get { return _tabWidth; }
      set { _tabWidth = value; }
    }

    public int PaperWidth
    {
      get { return _paperWidth; }
      set { _paperWidth = value; }
    }

    public int PaperHeight
    {
      get { return _paperHeight; }
      set { _paperHeight = value; }
    }

    public int LeftMargin
    {
      get { return _leftMargin; }
      set { _leftMargin = value; }
    }

    public int TopMargin
    {
      get { return _topMargin; }
      set { _topMargin = value; }
    }

    public int RightMargin
    {
      get { return _rightMargin; }
      set { _rightMargin = value; }
    }

    public int BottomMargin
    {
      get { return _bottomMargin; }
      set { _bottomMargin = value; }
    }

    public bool Landscape
    {
      get { return _landscape; }
      set { _landscape = value; }
    }

    public bool Changed
    {
      get { return _changed; }
      set { _changed = value; }
    }
  }
}
