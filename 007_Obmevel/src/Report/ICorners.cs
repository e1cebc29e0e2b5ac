/*
 * The four corners of a round border, with Reset.
 */
namespace Obmevel.Report
{
	// public
	public interface ICorners
	{
		void Reset();

		ICorner LeftTop { set; get; }
		ICorner RightTop { set; get; }
		ICorner RightBottom { set; get; }
		ICorner LeftBottom { set; get; }
	}
}
