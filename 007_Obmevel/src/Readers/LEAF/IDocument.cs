namespace Obmevel.Readers.LEAF
{
	/// <summary>
	/// Represents LEAF document
	/// </summary>
	public interface IDocument
	{
		/// <summary>
		/// Gets document information
		/// </summary>
		IInfo Info { get; }

		/// <summary>
		/// Gets bookmarks
		/// </summary>
		IBookmarkCollection Bookmarks { get; }

		/// <summary>
		/// Gets pages
		/// </summary>
		IPageCollection Pages { get; }
	}
}
