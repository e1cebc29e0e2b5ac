namespace Obmevel.Report.Bookmark {

  /// <summary>
  /// Represent instance of Level
  /// </summary>
  public class Level : ILevel {

    private bool _opened;

    /// <summary>
    /// Initializes a new instance of the Level class
    /// </summary>
    public Level()
      : this(false) {
    }

    /// <summary>
    /// Initializes a new instance of the Level class with specified 
    /// opened state.
    /// </summary>
    /// <param name="opened">Opened flag</param>
    public Level(bool opened) {
      // A level created with no arguments is closed, because the default constructor passes false.
      _opened = opened;
    }

    /// <summary>Opened</summary>
    public bool Opened {
      get { return _opened; }
      set { _opened = value; }
    }
  }
}
