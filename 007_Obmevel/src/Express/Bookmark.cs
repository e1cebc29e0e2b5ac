using System;

namespace Obmevel.Express
{
	/// <summary>
	/// This class represents a concrete bookmarked destination.
	/// </summary>
	internal class Bookmark : IBookmark
	{
		#region Fields

		private string _reference;
		private string _caption;
		private bool _opened;
		private BookmarkCollection _content;
        
		#endregion
		
		#region Construction

		/// <summary>
		/// Initializes a new instance of the Bookmark class.
		/// </summary>
		/// <param name="reference">The reference to the bookmark destination.</param>
		/// <param name="caption">The text of the caption.</param>
		/// <param name="opened">Whether the bookmark is opened up in the outline tree.</param>
		public Bookmark(string reference, string caption, bool opened)
		{
			_reference = reference;
			_caption = caption;
			_opened = opened;
			// Content always starts as an empty collection and has no setter, so it is never null
			// and children can be added without a check.
			_content = new BookmarkCollection();
		}

		#endregion

		#region Properties

		/// <summary>
		/// Gets the reference.
		/// </summary>
		public string Reference
		{
			get { return _reference; }
		}


		/// <summary>
		/// Gets the caption text.
		/// </summary>
		public string Caption
		{
			get { return _caption; }
		}


		/// <summary>
		/// Gets whether the bookmark is opened up in the outline tree.
		/// </summary>
		public bool Opened
		{
			get { return _opened; }
		}


		/// <summary>
		/// Gets the collection of child bookmarks.
		/// </summary>
		public BookmarkCollection Content
		{
			get { return _content; }
		}
		

		#endregion

		#region Methods

		/// <summary>
		/// Adds bookmark to report.
		/// </summary>
		/// <param name="reference">The reference to the bookmark destination.</param>
		/// <param name="caption">The text of the caption.</param> 
		/// <param name="opened">Whether the bookmark is opened up in the outline tree.</param>
		/// <returns>Bookmark interface.</returns>
        public IBookmark AddBookmark(string reference, string caption, bool opened)
        {
            // Null reference or caption is rejected here, while the constructor stores whatever it
            // is given.
            if (reference == null)
            {
                throw new ArgumentNullException("reference");
            }
            if (caption == null)
            {
                throw new ArgumentNullException("caption");
            }
            // Each child gets its own empty collection, so bookmarks can nest to any depth;
            // returning the child lets callers add children beneath it.
            Bookmark child = new Bookmark(reference, caption, opened);
            _content.Add(child);
            return child;
        }

		#endregion
	}
}
