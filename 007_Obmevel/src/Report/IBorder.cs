/*
 * One border line: width, color, a System.Drawing.Drawing2D dash pattern, and Reset.
 */
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Obmevel.Report
{
	// public
	public interface IBorder
	{
		void Reset();

		float Width { set; get; }
		Color Color { set; get; }
		DashStyle Pattern { set; get; }
	}
}
