/*
 * The side a text Frame aligns to; Frame defaults to Left.
 */
namespace Obmevel.Report
{
	// public
	public enum FrameAlignment
	{
		Left,
		Right,
	}
}
