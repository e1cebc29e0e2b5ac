/*
 * A bookmark node holds a reference, a caption and an opened flag, plus an ordered list of child
 * bookmarks; nesting is built only by calling AddBookmark on a parent.
 */
using System.Collections.Generic;

namespace Obmevel.Report.Bookmarks
{
    class Bookmark : IBookmark
    {
        public Bookmark(string reference, string caption, bool opened)
        {
            Reference = reference;
            Caption = caption;
            Opened = opened;

            Content = new List<Bookmark>();
        }
        #region IBookmark Members
        public string Reference { get; private set; }
        public string Caption { get; private set; }
        public bool Opened { get; private set; }

        public List<Bookmark> Content { get; private set; }
        #endregion
        #region Methods
        /// <summary>
        /// Rejects a null or empty reference or caption with ArgumentException before anything is
        /// added. Otherwise the new child is appended to the end of Content and returned, so the
        /// caller can add bookmarks beneath it.
        /// </summary>
        public IBookmark AddBookmark(string reference, string caption, bool opened)
        {
            if (string.IsNullOrEmpty(reference)) throw new System.ArgumentException("reference");
            if (string.IsNullOrEmpty(caption)) throw new System.ArgumentException("caption");

            Bookmark bookmark = new Bookmark(reference, caption, opened);
            Content.Add(bookmark);

            return bookmark;
        }
        #endregion
    }
}
