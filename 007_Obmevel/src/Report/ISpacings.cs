/*
 * Spacing sizes for the four sides, with Reset.
 */
namespace Obmevel.Report
{
	// public
	public interface ISpacings
	{
		void Reset();

		float Left { set; get; }
		float Top { set; get; }
		float Right { set; get; }
		float Bottom { set; get; }
	}
}
