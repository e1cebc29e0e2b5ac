namespace Obmevel.Readers.LEAF
{
	/// <summary>
	/// Represents bookmark node
	/// </summary>
	public interface IBookmark
	{
		/// <summary>
		/// Gets content collection
		/// </summary>
		IBookmarkCollection Content { get; }
	}
}
