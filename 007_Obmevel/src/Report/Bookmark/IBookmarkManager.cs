/*
 * Holds the root bookmark and the list of nesting-level settings.
 */
namespace Obmevel.Report.Bookmark
{
	// public
	public interface IBookmarkManager
	{
		ILevelCollection Levels { get; }
		IBookmark Root { get; }
		ILevel AddLevel();
	}
}
