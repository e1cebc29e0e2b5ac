using System.Collections.Generic;

namespace Obmevel.Readers.LEAF
{
	/// <summary>
	/// Represents page collection
	/// </summary>
	public interface IPageCollection : IEnumerable<IPage>
	{
		/// <summary>
		/// Gets the number of pages in the collection
		/// </summary>
		int Count { get; }

		/// <summary>
		/// Gets the page at a specific index
		/// </summary>
		/// <param name="index">Index</param>
		/// <returns>Page</returns>
		IPage this [int index] { get; }
	}
}
