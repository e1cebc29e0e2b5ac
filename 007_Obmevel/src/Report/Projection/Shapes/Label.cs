/*
 * Draws a report label's text in its font and brush, rotating it about its anchor point when it
 * has an angle, and measures its rotated extent.
 */
using Obmevel.Graphics;
using R = Obmevel.Report.Shapes;

namespace Obmevel.Report.Projection.Shapes
{
	internal class Label : Area
	{
		private readonly R.Label _label;
		
		public Label(R.Label label)
		{
			_label = label;
		}

		/// <summary>
		/// Sets graphics.Font as a side effect, because StringWidth and FontMetrics measure with
		/// the current font. Rotation is about (X, Y), so that corner stays fixed and can seed the
		/// union with the other three rotated corners. Empty text gives a zero-size box at the
		/// anchor.
		/// </summary>
		public override Obmevel.Graphics.Rectangle GetBounds(IGraphics graphics)
		{
			if (string.IsNullOrEmpty(_label.Text))
				return new Obmevel.Graphics.Rectangle(_label.X, _label.Y, 0, 0);
			
			graphics.Font = _label.Font;
			float width = graphics.StringWidth(_label.Text);
			float height = graphics.FontMetrics.Height;

			Matrix m = new Matrix();
			m.RotateAt(_label.Angle, new Point(_label.X, _label.Y));

			return new Obmevel.Graphics.Rectangle(_label.X, _label.Y, 0, 0).Union(
					 m.TransformPoint(_label.X + width, _label.Y)).Union(
					 m.TransformPoint(_label.X + width, _label.Y + height)).Union(
					 m.TransformPoint(_label.X, _label.Y + height));
		}

		public override void Draw(IGraphics graphics)
		{
			if (Width <= 0 || Height <= 0 || string.IsNullOrEmpty(_label.Text))
				return;

			Point point = ClientToView(0, 0);
			float X = point.X + _scene.Left;
			float Y = point.Y + _scene.Top;

			// Text
			graphics.Font = _label.Font;
			graphics.Brush = _label.Brush;
			// Rotation is about the text's own anchor in view space, the same point GetBounds
			// rotates about.
			if (_label.Angle == 0)
			{
				graphics.DrawString(X + _label.X, Y + _label.Y, _label.Text);
			}
			else
			{
				graphics.SaveState();
				graphics.Rotate(X + _label.X, Y + _label.Y, _label.Angle);
				graphics.DrawString(X + _label.X, Y + _label.Y, _label.Text);
				graphics.RestoreState();
			}
		}
	}
}
