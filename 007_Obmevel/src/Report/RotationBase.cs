/*
 * The point an ILocation rotates around: one of four corners, or the center.
 */
namespace Obmevel.Report
{
	// public
	public enum RotationBase
	{
		LeftTop,
		RightTop,
		RightBottom,
		LeftBottom,
		Center,
	}
}
