/*
 * One corner of a round border: width, color, dash pattern and radius.
 */
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Obmevel.Report
{
	// public
	public interface ICorner
	{
		void Reset();

		float Width { set; get; }
		Color Color { set; get; }
		DashStyle Pattern { set; get; }
		float Radius { set; get; }
	}
}
