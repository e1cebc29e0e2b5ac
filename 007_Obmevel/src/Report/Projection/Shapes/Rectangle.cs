/*
 * Draws a report rectangle with its pen and brush, either square-cornered or rounded, optionally
 * rotated about its centre, and bounds it by its rotated corners.
 */
using Obmevel.Graphics;
using R = Obmevel.Report.Shapes;

namespace Obmevel.Report.Projection.Shapes
{
	internal class Rectangle : Area
	{
		private R.Rectangle _rectangle;

		public Rectangle(R.Rectangle rectangle)
		{
			_rectangle = rectangle;
		}

		/// <summary>
		/// With Angle 0 the rotation is identity and the result is X, Y, Width, Height. Otherwise
		/// it is the box around the four corners rotated about the centre.
		/// </summary>
		public override Obmevel.Graphics.Rectangle GetBounds(IGraphics graphics)
		{
			Point center = _rectangle.GetCenter();

			Matrix m = new Matrix();
			m.RotateAt(_rectangle.Angle, center);

			Point point = m.TransformPoint(_rectangle.X, _rectangle.Y);
			return new Obmevel.Graphics.Rectangle(point.X, point.Y, 0, 0).Union(
					 m.TransformPoint(_rectangle.X+_rectangle.Width, _rectangle.Y))
					.Union(m.TransformPoint(_rectangle.X+_rectangle.Width, _rectangle.Y+_rectangle.Height))
					.Union(m.TransformPoint(_rectangle.X, _rectangle.Y+_rectangle.Height));
		}

		public override void Draw(IGraphics graphics)
		{
			if (Width <= 0 || Height <= 0)
				return;

			Point point = ClientToView(0, 0);
			float X = point.X + _scene.Left;
			float Y = point.Y + _scene.Top;

			graphics.Pen = _rectangle.Pen;
			graphics.Brush = _rectangle.Brush;
			if (_rectangle.Angle == 0)
			{
				// The radius is doubled because DrawRoundRect takes the corner arc's width and
				// height. Radius 4 gives an 8 by 8 arc, and 0 selects the plain rectangle.
				float c = _rectangle.Radius * 2;
				if (c == 0)
					graphics.DrawRectangle(X + _rectangle.X, Y + _rectangle.Y, _rectangle.Width, _rectangle.Height, PaintMode.FillStroke);
				else
					graphics.DrawRoundRect(X + _rectangle.X, Y + _rectangle.Y, _rectangle.Width, _rectangle.Height, 
						c, c, PaintMode.FillStroke);
			}
			else
			{
				Point center = _rectangle.GetCenter();
				// The rotated branch repeats the same corner choice inside a saved state, rotating
				// about the view-space centre.
				graphics.SaveState();
				graphics.Rotate(X + center.X, Y + center.Y, _rectangle.Angle);
				float c = _rectangle.Radius * 2;
				if (c == 0)
					graphics.DrawRectangle(X + _rectangle.X, Y + _rectangle.Y, _rectangle.Width, _rectangle.Height, PaintMode.FillStroke);
				else
					graphics.DrawRoundRect(X + _rectangle.X, Y + _rectangle.Y, _rectangle.Width, _rectangle.Height,
						c, c, PaintMode.FillStroke);

				graphics.RestoreState();
			}
		}
	}
}
