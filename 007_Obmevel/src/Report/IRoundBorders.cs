/*
 * Borders that add four rounded corners; RoundBorders implements it.
 */
namespace Obmevel.Report
{
	// public
	public interface IRoundBorders : IBorders
	{
		ICorners Corners { set; get; }
	}
}
