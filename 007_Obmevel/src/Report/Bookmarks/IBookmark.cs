/*
 * Declares a bookmark node whose AddBookmark returns another IBookmark, so bookmarks can be nested
 * by calling it on the result.
 */
namespace Obmevel.Report.Bookmarks
{
    public interface IBookmark
    {
        IBookmark AddBookmark(string reference, string caption, bool opened);
    }
}
