/*
 * A bookmark entry with a title, open state and destination, linked to its parent and child
 * bookmarks.
 */
using System.Xml.Serialization;

using Obmevel.Report.Target;

namespace Obmevel.Report.Bookmark
{
	// public
	public interface IBookmark
	{
		string Title { set; get; }
		bool Opened { set; get; }
		IDestination Destination { set; get; }
		IBookmark Parent { set; get; }
		IBookmarkCollection Bookmarks { get; }
		IBookmark AddBookmark();
	}
}
