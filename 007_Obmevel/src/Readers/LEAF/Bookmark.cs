/*
 * Reads a bookmark tree from a LEAF stream. Each record holds a page index, x, y, a title, an
 * opened flag and a child count, and a bookmark's children follow it in depth-first order.
 */
using System.Collections.Generic;

namespace Obmevel.Readers.LEAF
{
    internal class Bookmark : IBookmark
    {
        #region Private Fields

        private int _pageIndex;

        private float _x;

        private float _y;

        private string _title;

        private bool _opened;

        private BookmarkCollection _content;

        #endregion

        #region Constructors

        public Bookmark()
        {
            _content = new BookmarkCollection();
        }

        #endregion

        #region Public Properties

        public int PageIndex
        {
            get { return _pageIndex; }
        }

        public float X
        {
            get { return _x; }
        }

        public float Y
        {
            get { return _y; }
        }

        public string Title
        {
            get { return _title; }
        }

        public bool Opened
        {
            get { return _opened; }
        }

        public IBookmarkCollection Content
        {
            get { return _content; }
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Walks the tree without recursion. parents and remaining are parallel stacks, so the top
        /// count always belongs to the top bookmark. For example, counts of root 2, A 1, B 0 and C
        /// 0 read root, A, B under A, then C under root. Reading stops early once the stream ends.
        /// </summary>
        public void Read(Reader reader)
        {
            Stack<Bookmark> parents = new Stack<Bookmark>();
            Stack<int> remaining = new Stack<int>();

            parents.Push(this);
            remaining.Push(ReadFields(reader));

            while (parents.Count > 0)
            {
                int count = remaining.Pop();

                // An exhausted count or the end of the stream closes the current bookmark and
                // returns to its parent. Both stacks unwind together.
                if (count <= 0 || reader.Stream.Position >= reader.Stream.Length)
                {
                    parents.Pop();
                    continue;
                }

                remaining.Push(count - 1);

                Bookmark child = new Bookmark();

                parents.Peek()._content.Add(child);

                parents.Push(child);
                remaining.Push(child.ReadFields(reader));
            }
        }

        /// <summary>
        /// Fills this bookmark's fields and returns the child count that ends its record.
        /// </summary>
        private int ReadFields(Reader reader)
        {
            _pageIndex = reader.ReadInt();

            _x = reader.ReadFloat();

            _y = reader.ReadFloat();

            _title = reader.ReadString();

            _opened = reader.ReadBoolean();

            return reader.ReadInt();
        }

        #endregion
    }
}
