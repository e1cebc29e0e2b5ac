/*
 * Draws a report ellipse with its pen and brush, optionally rotated about its centre, and reports
 * the axis-aligned box enclosing its rotated frame.
 */
using Obmevel.Graphics;
using R = Obmevel.Report.Shapes;

namespace Obmevel.Report.Projection.Shapes
{
	internal class Ellipse : Area
	{
		private R.Ellipse _ellipse;

		public Ellipse(R.Ellipse ellipse)
		{
			_ellipse = ellipse;
		}

		/// <summary>
		/// Rotates the four corners of the unrotated frame about the centre and unions them. With
		/// Angle 0 the rotation is identity, so the result is X, Y, Width, Height unchanged.
		/// </summary>
		public override Obmevel.Graphics.Rectangle GetBounds(IGraphics graphics)
		{
			Point center = _ellipse.GetCenter();

			Matrix m = new Matrix();
			m.RotateAt(_ellipse.Angle, center);

			Point point = m.TransformPoint(_ellipse.X, _ellipse.Y);
			return new Obmevel.Graphics.Rectangle(point.X, point.Y, 0, 0).Union(
					 m.TransformPoint(_ellipse.X+_ellipse.Width, _ellipse.Y))
					.Union(m.TransformPoint(_ellipse.X+_ellipse.Width, _ellipse.Y+_ellipse.Height))
					.Union(m.TransformPoint(_ellipse.X, _ellipse.Y+_ellipse.Height));
		}

		public override void Draw(IGraphics graphics)
		{
			if (Width <= 0 || Height <= 0)
				return;

			Point point = ClientToView(0, 0);
			float X = point.X + _scene.Left;
			float Y = point.Y + _scene.Top;

			graphics.Pen = _ellipse.Pen;
			graphics.Brush = _ellipse.Brush;
			// An unrotated ellipse is drawn directly. Otherwise the rotation about the view-space
			// centre is applied inside a saved state so it does not affect later drawing.
			if (_ellipse.Angle == 0)
			{
				graphics.DrawEllipse(X + _ellipse.X, Y + _ellipse.Y, _ellipse.Width, _ellipse.Height, PaintMode.FillStroke);
			}
			else
			{
				Point center = _ellipse.GetCenter();
				graphics.SaveState();
				graphics.Rotate(X + center.X, Y + center.Y, _ellipse.Angle);
				graphics.DrawEllipse(X + _ellipse.X, Y + _ellipse.Y, _ellipse.Width, _ellipse.Height, PaintMode.FillStroke);
				graphics.RestoreState();
			}
		}
	}
}
