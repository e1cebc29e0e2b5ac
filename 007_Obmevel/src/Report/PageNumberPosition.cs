/*
 * Two page number placements: at the top or at the bottom.
 */
namespace Obmevel.Report
{
	// public
	public enum PageNumberPosition
	{
		Top,
		Bottom,
	}
}
