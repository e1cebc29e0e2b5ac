/*
 * Draws a report pie slice with its pen and brush, optionally rotated about its centre, and bounds
 * it by the rotated corners of its full frame.
 */
using Obmevel.Graphics;
using R = Obmevel.Report.Shapes;

namespace Obmevel.Report.Projection.Shapes
{
	internal class Pie : Area
	{
		private R.Pie _pie;

		public Pie(R.Pie pie)
		{
			_pie = pie;
		}

		/// <summary>
		/// Bounds cover the whole rotated frame rather than just the slice, so even a narrow slice
		/// reports the full ellipse box.
		/// </summary>
		public override Obmevel.Graphics.Rectangle GetBounds(IGraphics graphics)
		{
			Point center = _pie.GetCenter();

			Matrix m = new Matrix();
			m.RotateAt(_pie.Angle, center);

			Point point = m.TransformPoint(_pie.X, _pie.Y);
			return new Obmevel.Graphics.Rectangle(point.X, point.Y, 0, 0).Union(
					 m.TransformPoint(_pie.X+_pie.Width, _pie.Y))
					.Union(m.TransformPoint(_pie.X+_pie.Width, _pie.Y+_pie.Height))
					.Union(m.TransformPoint(_pie.X, _pie.Y+_pie.Height));
		}

		public override void Draw(IGraphics graphics)
		{
			if (Width <= 0 || Height <= 0)
				return;

			Point point = ClientToView(0, 0);
			float X = point.X + _scene.Left;
			float Y = point.Y + _scene.Top;

			graphics.Pen = _pie.Pen;
			graphics.Brush = _pie.Brush;
			// An unrotated pie is drawn directly. Otherwise the rotation about the view-space
			// centre is wrapped in SaveState and RestoreState.
			if (_pie.Angle == 0)
			{
				graphics.DrawPie(X + _pie.X, Y + _pie.Y, _pie.Width, _pie.Height, 
					_pie.StartAngle, _pie.EndAngle, PaintMode.FillStroke);
			}
			else
			{
				Point center = _pie.GetCenter();
				graphics.SaveState();
				graphics.Rotate(X + center.X, Y + center.Y, _pie.Angle);
				graphics.DrawPie(X + _pie.X, Y + _pie.Y, _pie.Width, _pie.Height, 
					_pie.StartAngle, _pie.EndAngle, PaintMode.FillStroke);
				graphics.RestoreState();
			}
		}
	}
}
