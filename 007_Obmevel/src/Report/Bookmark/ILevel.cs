using Obmevel.Report.Text;

namespace Obmevel.Report.Bookmark
{
	// public
	/// <summary>
	/// Описание уровня вложенности закладок
	/// </summary>
	public interface ILevel
	{
		/// <summary>
		/// Whether bookmarks at this level start opened.
		/// </summary>
		bool Opened { set; get; }
	}
}
