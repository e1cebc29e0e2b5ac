using System.Collections.Generic;

namespace Obmevel.Express
{
	/// <summary>
	/// This class represents a collection of bookmarks.
	/// </summary>
	internal class BookmarkCollection : List <Bookmark>
	{
		#region Construction

		/// <summary>
		/// Initializes a new instance of the BookmarkCollection class.
		/// </summary>
		public BookmarkCollection()
		{
		}

		#endregion
    }
}
