/*
 * Holds page setup for one section: page size, four margins, orientation and a Changed flag. It
 * matches Document without the tab width, and Reset applies the same size and margin defaults, so
 * a fresh section and a fresh document hold equal page values. The copy constructor copies every
 * field or, for null, calls Reset.
 */
namespace Obmevel.RTF
{
  public class Section
  {
    private int _pageWidth;
    private int _pageHeight;
    private int _leftMargin;
    private int _topMargin;
    private int _rightMargin;
    private int _bottomMargin;
    private bool _landscape;
    private bool _changed;

    public Section()
    {
      Reset();
    }

    public Section(Section value)
    {
      if (value != null)
      {
        _pageWidth = value.PageWidth;
        _pageHeight = value.PageHeight;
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
      _pageWidth = 12240;
      _pageHeight = 15840;
      _leftMargin = 1800;
      _topMargin = 1440;
      _rightMargin = 1800;
      _bottomMargin = 1440;
      // Landscape is only a flag; PageWidth and PageHeight keep their values when it changes, so
      // with defaults the width 12240 stays below the height 15840.
      _landscape = false;
      _changed = false;
    }

    public int PageWidth
    {
      get { return _pageWidth; }
      set { _pageWidth = value; }
    }

    public int PageHeight
    {
      get { return _pageHeight; }
      set { _pageHeight = value; }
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
