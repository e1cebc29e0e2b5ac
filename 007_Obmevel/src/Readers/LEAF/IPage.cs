using Obmevel.Graphics;

namespace Obmevel.Readers.LEAF
{
	/// <summary>
	/// Represents document page
	/// </summary>
	public interface IPage
	{
		/// <summary>
		/// Gets page width
		/// </summary>
		float Width { get; }

		/// <summary>
		/// Gets page height
		/// </summary>
		float Height { get; }

		/// <summary>
		/// Renders the page to a graphics
		/// </summary>
		/// <param name="graphics">Graphics</param>
		/// <exception cref="LEAFException">If error occurs while reading LEAF format</exception>
		void Render(IGraphics graphics);
	}
}
