/*
 * Left and right spacing of a grid column, with Reset.
 */
namespace Obmevel.Report.Grid
{
	// public
	public interface IColumnSpacings
	{
		void Reset();

		float Left { set; get; }
		float Right { set; get; }
	}
}
