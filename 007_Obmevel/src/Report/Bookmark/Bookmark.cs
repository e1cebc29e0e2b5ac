namespace Obmevel.Report.Bookmark {
  using Obmevel.Report.Target;

  /// <summary>
  /// Represent instance of Bookmark
  /// </summary>
  public class Bookmark : IBookmark {

    /// <summary>Title</summary>
    private string _title;
    /// <summary>Opened flag</summary>
    private bool _opened;

    /// <summary>Destination</summary>
    private IDestination _destination;

    /// <summary>Parent bookmark</summary>
    private IBookmark _parent;
    /// <summary>Collection of bookmarks</summary>
    private IBookmarkCollection _bookmarks;

    /// <summary>
    /// Initializes a new instance of the Bookmark class
    /// </summary>
    public Bookmark() {
      // Title and destination start out null. The child collection is created with this bookmark
      // as owner, so items added through it get this bookmark as their Parent.
      _title = null;
      _opened = false;

      _destination = null;

      _parent = null;
      _bookmarks = new BookmarkCollection();
      _bookmarks.Owner = this;
    }

    /// <summary>Title</summary>
    public string Title {
      get { return _title; }
      set { _title = value; }
    }

    /// <summary>Opened</summary>
    public bool Opened {
      get { return _opened; }
      set { _opened = value; }
    }

    /// <summary>Destination</summary>
    public IDestination Destination {
      get { return _destination; }
      set { _destination = value; }
    }


    /// <summary>Parent bookmark</summary>
    public IBookmark Parent {
      get { return _parent; }
      set { _parent = value; }
    }

    /// <summary>Collection of bookmarks</summary>
    public IBookmarkCollection Bookmarks {
      get { return _bookmarks; }
    }

    /// <summary>
    /// Add(append) new child bookmark
    /// </summary>
    /// <returns>Instance of Bookmark class</returns>
    public IBookmark AddBookmark() {
      // Setting Parent here is repeated by _bookmarks.Add, which assigns its owner (this bookmark)
      // as Parent anyway.
      Bookmark bookmark = new Bookmark();
      bookmark.Parent = this;
      _bookmarks.Add(bookmark);

      return bookmark;
    }
  }
}
