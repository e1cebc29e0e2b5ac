/*
 * Builds the outline tree. Each Bookmark holds a title, a target and child bookmarks, and
 * AddBookmark creates a child that points at a position on a page of the owning Document.
 */
using System.Collections.Generic;

namespace Obmevel.XPS
{
	internal class Bookmark
	{
		private Document _document;
		private string _title;
		private Target _target;
		private BookmarkCollection _content;

		/// <summary>
		/// Used alone for the root bookmark, whose title and target stay null so that only its
		/// Content is ever written.
		/// </summary>
		public Bookmark(Document document)
		{
			_document = document;
			_content = new BookmarkCollection();
		}

		public Bookmark(Document document, string title, Target target)
			: this(document)
		{
			_title = title;
			_target = target;
		}

		public string Title
		{
			get { return _title; }
		}

		public Target Target
		{
			get { return _target; }
		}

		public BookmarkCollection Content
		{
			get { return _content; }
		}

		public Bookmark AddBookmark(int pageIndex, float x, float y, string title)
		{
			Page page = _document.Pages[pageIndex];
			Bookmark b = new Bookmark(_document, title, page.GetTarget(x, y));

			_content.Add(b);

			return b;
		}
	}

	internal class BookmarkCollection : List<Bookmark>
	{
	}
}
