/*
 * A gradient background built from start and end colors or from a ColorBlend, with an Angle.
 */
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Obmevel.Report
{
	// public
	public interface ILinearGradientBackground : IBackground
	{
		Color StartColor { set; get; }
		Color EndColor { set; get; }
		ColorBlend Blend { set; get; }
		float Angle { set; get; }
	}
}
