/*
 * Keeps a report's bookmark layout: a caller-assigned root bookmark and a level collection that
 * grows only through AddLevel, which appends each new Level and returns it.
 */
namespace Obmevel.Report.Bookmarks
{
    class Bookmarks : IBookmarks
    {
        private LevelCollection _levels;
        /// <summary>
        /// Stays null until a caller sets Root; nothing here creates it.
        /// </summary>
        private Bookmark _root;

        public Bookmarks()
        {
            _levels = new LevelCollection();
        }

        #region IBookmarks Members

        public LevelCollection Levels
        {
            get
            {
                return _levels;
            }
        }

        public Bookmark Root
        {
            get 
            {
                return _root;
            }
            set 
            {
                _root = value;
            }
        }

        public ILevel AddLevel()
        {
          Level l=new Level();
          _levels.Add(l);
          return l;
        }
        /// <summary>
        /// Passes opened to the Level constructor; otherwise matches AddLevel().
        /// </summary>
        public ILevel AddLevel(bool opened)
        {
            Level l = new Level(opened);
            _levels.Add(l);
            return l;
        }

        #endregion
    }
}
