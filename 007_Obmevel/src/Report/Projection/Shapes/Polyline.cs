/*
 * Strokes a report polyline with its pen after shifting each point into view space. Unlike
 * Polygon, it sets no brush and draws through DrawLines with no PaintMode.
 */
using Obmevel;
using Obmevel.Graphics;
using R = Obmevel.Report.Shapes;

namespace Obmevel.Report.Projection.Shapes
{
	internal class Polyline : Area
	{
		private R.Polyline _polyline;

		public Polyline(R.Polyline polyline)
		{
			_polyline = polyline;
		}

		public override Obmevel.Graphics.Rectangle GetBounds(IGraphics graphics)
		{
			int n = _polyline.Points.Count; 
			// No points gives a zero-size box at the origin; otherwise the box grows from the
			// first point. Example: (1,5) and (4,2) give x from 1 to 4 and y from 2 to 5.
			if (n == 0)
				return new Obmevel.Graphics.Rectangle(0, 0, 0, 0);

			Obmevel.Graphics.Rectangle rect = new Obmevel.Graphics.Rectangle(_polyline.Points[0].X, _polyline.Points[0].Y, 0, 0);
			for(int xi=1; xi<n; xi++)
			{
				Point p = _polyline.Points[xi];
				rect = rect.Union(p.X, p.Y);
			}
			return rect;
		}

		public override void Draw(IGraphics graphics)
		{
			if (Width <= 0 || Height <= 0)
				return;

			Point point = ClientToView(0, 0);
			float X = point.X + _scene.Left;
			float Y = point.Y + _scene.Top;

			int n = _polyline.Points.Count;
			PointCollection pc = new PointCollection();
			for(int xi=0; xi<n; xi++)
			{
				Point p = _polyline.Points[xi];
				pc.Add(X + p.X, Y + p.Y);
			}
			
			graphics.Pen = _polyline.Pen;
			graphics.DrawLines(pc);
		}
	}
}
