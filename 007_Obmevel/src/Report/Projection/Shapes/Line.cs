/*
 * Draws a report line segment with its pen after offsetting it into view space; its bounds are the
 * box spanned by its two end points.
 */
using Obmevel.Graphics;
using R = Obmevel.Report.Shapes;

namespace Obmevel.Report.Projection.Shapes
{
	internal class Line : Area
	{
		private R.Line _line;

		public Line(R.Line line)
		{
			_line = line;
		}

		public override Obmevel.Graphics.Rectangle GetBounds(IGraphics graphics)
		{
			return new Obmevel.Graphics.Rectangle(_line.X1, _line.Y1, 0, 0).Union(
				_line.X2, _line.Y2);
		}

		public override void Draw(IGraphics graphics)
		{
			if (Width <= 0 || Height <= 0)
				return;

			Point point = ClientToView(0, 0);
			float X = point.X + _scene.Left;
			float Y = point.Y + _scene.Top;

			graphics.Pen = _line.Pen;
			graphics.DrawLine(X + _line.X1, Y + _line.Y1, X + _line.X2, Y + _line.Y2);
		}
	}
}
