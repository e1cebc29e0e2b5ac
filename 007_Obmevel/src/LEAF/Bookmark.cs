/*
 * Builds a tree of bookmarks and writes it depth first. Each node writes its page index, position,
 * title and open flag, then its child count, then each child in turn, so a reader can rebuild the
 * nesting from the counts alone.
 */
using System;
using System.Collections.Generic;
using Obmevel.Utils;

namespace Obmevel.LEAF
{
    internal class Bookmark
    {
        #region Fields

        private int _pageIndex;
        private float _x;
        private float _y;
        private string _title;
        private bool _opened;
        private BookmarkCollection _content;

        #endregion

        #region Constructor

        public Bookmark()
        {
            _content = new BookmarkCollection();
        }
        public Bookmark(int pageIndex, float x, float y, string title, bool opened)
            : this()
        {
            _pageIndex = pageIndex;
            _x = x;
            _y = y;
            _title = title;
            _opened = opened;
        }

        #endregion

        #region Properties

        /// <summary>
        /// Creates the child, appends it to this node's content and returns it, so callers can add
        /// grandchildren to it.
        /// </summary>
        public Bookmark AddBookmark(int pageIndex, float x, float y, string title, bool opened)
        {
            Bookmark bookmark = new Bookmark(pageIndex, x, y, title, opened);
            _content.Add(bookmark);
            return bookmark;
        }

        public BookmarkCollection Content
        {
            get { return _content; }
        }

        #endregion

        #region Write

        /// <summary>
        /// Writes the node before its children. The child count must come before the children
        /// because it is the only marker of where this node's subtree ends.
        /// </summary>
        public void Write(Writer writer)
        {
            writer.Write(_pageIndex);
            writer.Write(_x);
            writer.Write(_y);
            writer.Write(_title);
            writer.Write(_opened);
            writer.Write(_content.Count);
            foreach (Bookmark bookmark in _content)
            {
                bookmark.Write(writer);
            }
        }

        #endregion
    }

    internal class BookmarkCollection : List<Bookmark>
    {
    }
}
