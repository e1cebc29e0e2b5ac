namespace Obmevel.Report.Figure {

  using System.Collections;
  using Obmevel.Report.Shape;

  /// <summary>
  /// Figure - reusable mark
  /// </summary>
  public class Figure : IFigure {

    /// <summary>Name of figure</summary>
    private string _name;

    /// <summary>Width</summary>
    private float _width;
    /// <summary>Height</summary>
    private float _height;

    /// <summary>Content</summary>
    private IElementCollection _content;

    /// <summary>
    /// Initializes a new instance of the Figure class
    /// </summary>
    public Figure() {
      // A figure with a null name is never stored by FigureManager.UpdateFigures, so GetFigure
      // cannot find it.
      _name = null;
      _width = 0f;
      _height = 0f;

      _content = new ElementCollection();
    }

    /// <summary>Name of figure</summary>
    public string Name {
      get { return _name; }
      set { _name = value; }
    }

    /// <summary>Width</summary>
    public float Width {
      get { return _width; }
      set { _width = value; }
    }

    /// <summary>Height</summary>
    public float Height {
      get { return _height; }
      set { _height = value; }
    }

    /// <summary>Content</summary>
    public IElementCollection Content {
      get { return _content; }
    }

    /// <summary>
    /// Add(append) new element of Label type 
    /// </summary>
    /// <returns>Label element</returns>
    public ILabel AddLabel() {
      // Unlike Collection children, shape elements get no Parent or width here; they are only
      // appended in order.
      Label label = new Label();
      _content.Add(label);

      return label;
    }

    /// <summary>
    /// Add(append) new element of Line type 
    /// </summary>
    /// <returns>Line element</returns>
    public ILine AddLine() {
      Line line = new Line();
      _content.Add(line);

      return line;
    }

    /// <summary>
    /// Add(append) new element of Polyline type 
    /// </summary>
    /// <returns>Polyline element</returns>
    public IPolyline AddPolyline() {
      Polyline polyline = new Polyline();
      _content.Add(polyline);

      return polyline;
    }

    /// <summary>
    /// Add(append) new element of Rectangle type 
    /// </summary>
    /// <returns>Rectangle element</returns>
    public IRectangle AddRectangle() {
      Rectangle rectangle = new Rectangle();
      _content.Add(rectangle);

      return rectangle;
    }

    /// <summary>
    /// Add(append) new element of RoundRect type 
    /// </summary>
    /// <returns>RoundRect element</returns>
    public IRoundRect AddRoundRect() {
      RoundRect roundRect = new RoundRect();
      _content.Add(roundRect);

      return roundRect;
    }

    /// <summary>
    /// Add(append) new element of Arc type 
    /// </summary>
    /// <returns>Arc element</returns>
    public IArc AddArc() {
      Arc arc = new Arc();
      _content.Add(arc);

      return arc;
    }

    /// <summary>
    /// Add(append) new element of Pie type 
    /// </summary>
    /// <returns>Pie element</returns>
    public IPie AddPie() {
      Pie pie = new Pie();
      _content.Add(pie);

      return pie;
    }

    /// <summary>
    /// Add(append) new element of Chord type 
    /// </summary>
    /// <returns>Chord element</returns>
    public IChord AddChord() {
      Chord chord = new Chord();
      _content.Add(chord);

      return chord;
    }

    /// <summary>
    /// Add(append) new element of Ellipse type 
    /// </summary>
    /// <returns>Ellipse element</returns>
    public IEllipse AddEllipse() {
      Ellipse ellipse = new Ellipse();
      _content.Add(ellipse);

      return ellipse;
    }

    /// <summary>
    /// Add(append) new element of Path type 
    /// </summary>
    /// <returns>Path element</returns>
    public IPath AddPath() {
      Path path = new Path();
      _content.Add(path);

      return path;
    }

    /// <summary>
    /// Scan styles used by element and inserts them into specified hash
    /// </summary>
    /// <param name="hash">Specified hash</param>
    public void ScanStyles(Hashtable hash) {
      // Scans only the elements held by this figure and adds no style of its own.
      int size = _content.Size;
      for (int i = 0; i < size; i++) {
        IElement element = _content[i];
        element.ScanStyles(hash);
      }
    }
  }
}
