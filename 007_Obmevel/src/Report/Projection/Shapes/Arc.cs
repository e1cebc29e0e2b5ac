/*
 * Projects a report arc shape into an area by stroking the arc with the shape's pen inside the
 * area's scene box. When the shape has an angle, the arc is rotated about the shape's centre.
 */
namespace Obmevel.Report.Projection.Shapes
{
	internal class Arc : Area
	{
		private Obmevel.Report.Shapes.Arc _arc;

		public Arc(Obmevel.Report.Shapes.Arc arc)
		{
			_arc = arc;
		}

		/// <summary>
		/// Bounds are the shape's own rectangle rotated about its centre, in the shape's
		/// coordinates; unlike the base version, they leave out the area's Left, Top and Spacings.
		/// </summary>
		public override Obmevel.Graphics.Rectangle GetBounds(Obmevel.Graphics.IGraphics graphics)
		{
			var center = _arc.GetCenter();

			var matrix = new Obmevel.Graphics.Matrix();
			matrix.RotateAt(_arc.Angle, center);

			var p = matrix.TransformPoint(_arc.X, _arc.Y);
			var r = new Obmevel.Graphics.Rectangle(p.X, p.Y, 0, 0);
			p = matrix.TransformPoint(_arc.X + _arc.Width, _arc.Y);
			r = r.Union(p.X, p.Y);
			p = matrix.TransformPoint(_arc.X + _arc.Width, _arc.Y + _arc.Height);
			r = r.Union(p.X, p.Y);
			p = matrix.TransformPoint(_arc.X, _arc.Y + _arc.Height);
			return r.Union(p.X, p.Y);
		}

		public override void Draw(Obmevel.Graphics.IGraphics graphics)
		{
			if (Width <= 0 || Height <= 0) {
				return;
			}

			var p = ClientToView(0, 0);

			float l = p.X + _scene.Left;
			float t = p.Y + _scene.Top;

			graphics.Pen = _arc.Pen;

			if (_arc.Angle == 0) {
				graphics.DrawArc(l + _arc.X, t + _arc.Y, _arc.Width, _arc.Height, _arc.StartAngle, _arc.EndAngle, Obmevel.Graphics.PaintMode.Stroke);
			}
			else {
				// The rotation pivot is the shape's centre shifted by the same scene origin as the
				// arc itself, and the save and restore keep the rotation local to this arc.
				var center = _arc.GetCenter();
				graphics.SaveState();
				graphics.Rotate(l + center.X, t + center.Y, _arc.Angle);
				graphics.DrawArc(l + _arc.X, t + _arc.Y, _arc.Width, _arc.Height, _arc.StartAngle, _arc.EndAngle, Obmevel.Graphics.PaintMode.Stroke);
				graphics.RestoreState();
			}
		}
	}
}
