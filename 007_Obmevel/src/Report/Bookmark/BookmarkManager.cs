namespace Obmevel.Report.Bookmark {
  /// <summary>
  /// BookmarkManager consists of Bookmark's hierarhical structure and collection
  /// of bookmark's levels.
  /// </summary>
  public class BookmarkManager : IBookmarkManager {

    /// <summary>Levels</summary>
    private ILevelCollection _levels;
    /// <summary>Root bookmark</summary>
    private IBookmark _root;

    /// <summary>
    /// Initializes a new instance of the BookmarkManager class
    /// </summary>
    public BookmarkManager() {
      // The root is a plain Bookmark with no title and no parent. Top-level entries hang under it
      // through Root.AddBookmark.
      _levels = new LevelCollection();
      _root = new Bookmark();
    }

    /// <summary>Levels</summary>
    public ILevelCollection Levels {
      get { return _levels; }
    }

    /// <summary>Root</summary>
    public IBookmark Root {
      get { return _root; }
    }

    /// <summary>
    /// Add(append) new child level into Levels collection.
    /// </summary>
    /// <returns>Instance of Level class</returns>
    public ILevel AddLevel() {
      // Levels are appended in call order. Nothing shown ties a level to a bookmark depth.
      Level level = new Level();
      _levels.Add(level);

      return level;
    }
  }
}
