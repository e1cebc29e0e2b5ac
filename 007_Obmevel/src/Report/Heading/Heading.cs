namespace Obmevel.Report.Heading {

  using Obmevel.Report.Text;

  /// <summary>
  /// Represent instance of Heading
  /// </summary>
  public class Heading : IHeading {

    /// <summary>Level of heading</summary>
    private int _level;
    /// <summary>Text, that represent heading</summary>
    private IText _text;

    /// <summary>
    /// Initializes a new instance of the Heading class
    /// </summary>
    public Heading()
      : this(0, null) {
    }

    /// <summary>
    /// Initializes a new instance of the Heading class with specified level and
    /// title text
    /// </summary>
    /// <param name="level">Level of heading</param>
    /// <param name="text">Text, that represent heading</param>
    public Heading(int level, IText text) {
      // Neither the level nor the text is checked; the default constructor leaves the level at 0
      // and the text null.
      _level = level;
      _text = text;
    }

    /// <summary>Level of heading</summary>
    public int Level {
      get { return _level; }
      set { _level = value; }
    }

    /// <summary>Text, that represent heading</summary>
    public IText Text {
      get { return _text; }
      set { _text = value; }
    }
  }
}
