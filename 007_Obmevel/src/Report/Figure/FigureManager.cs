namespace Obmevel.Report.Figure {

  using System.Collections;

  /// <summary>
  /// FigureManager holds the collection of figures and finds them by name
  /// </summary>
  public class FigureManager : IFigureManager {

    /// <summary>Figures</summary>
    private IFigureCollection _figures;
    /// <summary>Figure hash</summary>
    private Hashtable _figureHash;

    /// <summary>
    /// Initializes a new instance of the FigureManager class
    /// </summary>
    public FigureManager() {
      _figures = new FigureCollection();
    }

    /// <summary>Figures</summary>
    public IFigureCollection Figures {
      get { return _figures; }
    }

    /// <summary>
    /// Add(append) new child figure into Figures collection.
    /// </summary>
    /// <returns>Instance of Figure class</returns>
    public IFigure AddFigure() {
      Figure figure = new Figure();
      _figures.Add(figure);

      return figure;
    }

    /// <summary>
    /// Get figure by name
    /// </summary>
    /// <param name="name">Name of figure</param>
    /// <returns>Instance of Figure class</returns>
    public IFigure GetFigure(string name) {
      // Lookups see only the figures that were present at the last UpdateFigures. Before the first
      // call every lookup returns null.
      if (name == null) {
        return null;
      } else if (_figureHash != null) {
        return (IFigure)_figureHash[name];
      }

      return null;
    }

    /// <summary>
    /// Update figures by trying to find them by name and remembering them in underlying 
    /// figure hash.
    /// </summary>
    public void UpdateFigures() {
      // The hash is rebuilt from scratch on each call, so renamed or removed figures drop out.
      _figureHash = new Hashtable(25);

      int size = _figures.Size;
      for (int i = 0; i < size; i++) {
        IFigure figure = _figures[i];
        if (figure.Name != null) {
          // With duplicate names the last figure in the collection wins, because a later match
          // overwrites an earlier one.
          if (!_figureHash.ContainsKey(figure.Name)) {
            _figureHash.Add(figure.Name, figure);
          } else {
            _figureHash[figure.Name] = figure;
          }
        }
      }
    }
  }
}
