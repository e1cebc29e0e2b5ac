/*
 * Draws a report polygon, filled and stroked, after shifting each point into view space, and
 * bounds it by its points.
 */
using Obmevel;
using Obmevel.Graphics;
using R = Obmevel.Report.Shapes;

namespace Obmevel.Report.Projection.Shapes
{
	internal class Polygon : Area
	{
		private R.Polygon _polygon;

		public Polygon(R.Polygon polygon)
		{
			_polygon = polygon;
		}

		public override Obmevel.Graphics.Rectangle GetBounds(IGraphics graphics)
		{
			int n = _polygon.Points.Count; 
			// An empty polygon reports a zero-size box at the origin. Otherwise the first point
			// seeds the box and each later point widens it.
			if (n == 0)
				return new Obmevel.Graphics.Rectangle(0, 0, 0, 0);

			Obmevel.Graphics.Rectangle rect = new Obmevel.Graphics.Rectangle(_polygon.Points[0].X, _polygon.Points[0].Y, 0, 0);
			for(int xi=1; xi<n; xi++)
			{
				Point p = _polygon.Points[xi];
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

			int n = _polygon.Points.Count;
			// A new collection holds the shifted points, so the report's own points keep their
			// local coordinates.
			PointCollection pc = new PointCollection();
			for(int xi=0; xi<n; xi++)
			{
				Point p = _polygon.Points[xi];
				pc.Add(X + p.X, Y + p.Y);
			}
			
			graphics.Pen = _polygon.Pen;
			graphics.Brush = _polygon.Brush;
			graphics.DrawPolygon(pc, PaintMode.FillStroke);
		}
	}
}
