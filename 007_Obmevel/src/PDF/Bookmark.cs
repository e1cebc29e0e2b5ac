/*
 * Builds the PDF outline tree: a bookmark with no parent is written as the Outlines root, and each
 * bookmark made through AddBookmark becomes an outline item that points at a position on a page.
 * Every bookmark keeps its children in an ordered list. Write reads First and Last from that list
 * and Prev and Next from the bookmark's place in its parent's list, so siblings must be in their
 * final order before any of them is written. AddBookmark reads _document.Pages, so the document
 * must already be set.
 */
using System;
using System.Collections.Generic;
using Obmevel.PDF.Atoms;

namespace Obmevel.PDF
{
    internal class Bookmark : Object
    {
        /// <summary>
        /// Null only for the outline root. Write uses this to choose between the Outlines form and
        /// the item form, and to find sibling links in the parent's child list.
        /// </summary>
        private Bookmark _parent;
        private Destination _destination;
        private string _title;
        /// <summary>
        /// The parameterless constructor leaves this false, so a root built that way has a negative
        /// Count. Write turns that value positive for the root.
        /// </summary>
        private bool _opened;
        private BookmarkCollection _content;

        public Bookmark()
        {
            _content = new BookmarkCollection();
        }

        public Bookmark(Bookmark parent, Destination destination, string title, bool opened) : this()
        {
            _parent = parent;
            _destination = destination;
            _title = title;
            _opened = opened;
        }

        private bool Opened 
        {
            get { return _opened; }
        }

        private BookmarkCollection Content
        {
            get { return _content; }
        }

        /// <summary>
        /// The number of visible descendants. A child that is open and has children adds one plus its
        /// own count, and any other child adds one. The result is negated when this bookmark is closed.
        /// For example, two leaf children under a closed bookmark give -2.
        /// </summary>
        private int Count
        {
            get
            {
                int n = 0;
                int s = _content.Count;
                for (int i = 0; i < s; i++)
                {
                    Bookmark bookmark = _content[i];
                    if (bookmark.Opened && bookmark.Content.Count > 0)
                    {
                        n += 1 + bookmark.Count;
                    }
                    else
                    {
                        ++n;
                    }
                }
                if (!_opened)
                {
                    n = -n;
                }
                return n;
            }
        }

        public Bookmark AddBookmark(int pageIndex, float x, float y, string title, bool opened)
        {
            var page = _document.Pages[pageIndex];
            // The y argument is flipped against the page height, so it counts down from the top
            // edge. For example, on an 842-high page, y = 100 becomes 742 in PDF's bottom-up
            // coordinates.
            var destination = new Destination(page, x, page.Height - y);
            var bookmark = new Bookmark(this, destination, title, opened);
            // The new bookmark goes both into this bookmark's child list, which drives the tree
            // links, and into the document, so it is written as its own object.
            _content.Add(bookmark);
            _document.Add(bookmark);
            return bookmark;
        }

        public override void Write(Writer writer)
        {
            writer.Write(_id);
            writer.Write(" 0 obj");
            writer.Write((byte)0x0A);

            var dictionary = new Dictionary { WrapBound = 0x01 };
            if (_parent == null)
            {
                dictionary.Add(new Name("Type"), new Name("Outlines"));
            }
            else
            {
                dictionary.Add(new Name("Parent"), new Reference(_parent));
                if (_title != null)
                {
                    dictionary.Add(new Name("Title"), new PDF.Atoms.String(_title));
                }
                if (_destination != null)
                {
                    dictionary.Add(new Name("Dest"), _destination);
                }
            }
            // First and Last are the two ends of the child list. A single child is both First and
            // Last, and a bookmark with no children gets neither entry.
            var length = _content.Count;
            if (length > 0)
            {
                dictionary.Add(new Name("First"), new Reference(_content[0]));
                dictionary.Add(new Name("Last"), new Reference(_content[length - 1]));
            }
            var count = Count;
            if (_parent != null)
            {
                length = _parent.Content.Count;
                // IndexOf returns -1 when this bookmark is not in its parent's list; then no Prev
                // or Next is written.
                int index = _parent.Content.IndexOf(this);
                if (index != -1)
                {
                    if (index > 0)
                    {
                        dictionary.Add(new Name("Prev"), new Reference(_parent.Content[index - 1]));
                    }
                    if (index < length - 1)
                    {
                        dictionary.Add(new Name("Next"), new Reference(_parent.Content[index + 1]));
                    }
                }
                // A zero Count means there are no children, and the entry is left out. A negative
                // value is kept as is so that a closed item is marked.
                if (count != 0)
                {
                    dictionary.Add(new Name("Count"), new PDF.Atoms.Integer(count));
                }
            }
            else
            {
                // The root's Count is written as a magnitude. For example, a root with three leaf
                // children computes -3 and writes 3.
                if (count < 0)
                {
                    count = -count;
                }
                if (count != 0)
                {
                    dictionary.Add(new Name("Count"), new PDF.Atoms.Integer(count));
                }
            }
            dictionary.Write(writer);
            writer.Write((byte)0x0A);
            writer.Write("endobj");
            writer.Write((byte)0x0A);
        }
    }
}
