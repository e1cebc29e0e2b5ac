/*
 * A pie slice drawn within an x, y, width and height box between a start angle and an end angle.
 * The slice is filled and stroked, and it can be rotated about the box centre.
 */
using System;
using Obmevel.Graphics;

namespace Obmevel.Express
{
	internal class Pie : Element, IPie
	{
		private Pen _pen;
		private Brush _brush;

		private float _x;
		private float _y;

		private float _width;
		private float _height;

		private float _startAngle;
		private float _endAngle;

		private float _angle;

		//-------------------------------------------------

		public Pie(Page page) : base(page)
		{
		}

		//-------------------------------------------------

		public Obmevel.Graphics.Pen Pen
		{
			get { return _pen; }

			set { _pen = value; }
		}

		public Obmevel.Graphics.Brush Brush
		{
			get { return _brush; }

			set { _brush = value; }
		}

		// Pie interface.

		public float X
		{
			get { return _x; }

			set { _x = value; }
		}

		public float Y
		{
			get { return _y; }

			set { _y = value; }
		}

		public float Width
		{
			get { return _width; }

			set {
				if (value < 0.0f) {
					// Negative sizes are rejected with no parameter name given; zero is allowed.
					throw new ArgumentOutOfRangeException(null, "[0.0, ...]");
				}

				_width = value;
			}
		}

		public float Height
		{
			get { return _height; }

			set {
				if (value < 0.0f) {
					throw new ArgumentOutOfRangeException(null, "[0.0, ...]");
				}

				_height = value;
			}
		}

		public float StartAngle
		{
			get { return _startAngle; }

			set { _startAngle = value; }
		}

		public float EndAngle
		{
			get { return _endAngle; }

			set { _endAngle = value; }
		}

		public float Angle
		{
			get { return _angle; }
		
			set { _angle = value; }
		}

		//-------------------------------------------------

		public Obmevel.Graphics.Point GetCenter()
		{
			// The centre is the box midpoint: x 10 with width 100 gives 60.
			float x = _x + _width / 2.0f;
			float y = _y + _height / 2.0f;

			return new Obmevel.Graphics.Point(x, y);
		}

		//-------------------------------------------------

		public override void Draw(Obmevel.Graphics.IGraphics graphics)
		{
			graphics.Pen = _pen;
			graphics.Brush = _brush;

			// Unrotated pies skip the state save and restore entirely.
			if (_angle == 0.0f) {
				graphics.DrawPie(_x, _y, _width, _height, _startAngle, _endAngle, PaintMode.FillStroke);
				return;
			}

			// Rotation pivots on the box centre, unlike Label and Image, which turn about their
			// anchor point.
			Obmevel.Graphics.Point point = GetCenter();

			// Saving first and restoring after keeps the rotation from applying to elements drawn
			// later.
			graphics.SaveState();
			graphics.Rotate(point.X, point.Y, _angle);

			graphics.DrawPie(_x, _y, _width, _height, _startAngle, _endAngle, PaintMode.FillStroke);

			graphics.RestoreState();
		}

		//-------------------------------------------------

		public override void Process(Visitor visitor)
		{
			visitor.Process(this);
			visitor.Exit(this);
		}

	}
}
