/*
 * A page element that places a bitmap at a left/top position and optionally rotates it. The bitmap
 * is scaled to a set width, and its height is derived from the bitmap's aspect ratio. Measure and
 * Draw compute the height the same way, so the size reported to layout code matches what is
 * painted.
 */
using System;

namespace Obmevel.Express
{
	internal class Image : Element, IImage
	{
		private Obmevel.Graphics.Image _value;

		private float _left;
		private float _top;
		private float _angle;

		private float _width;

		//-------------------------------------------------

		public Image(Page page, Obmevel.Graphics.Image value) : base(page)
		{
			// The constructor does not check value for null; Page.AddImage does that before
			// calling it.
			_value = value;
		}

		//-------------------------------------------------

		public Obmevel.Graphics.Image Value
		{
			get { return _value; }
		}

		// Image interface.

		public float Left
		{
			get { return _left; }

			set { _left = value; }
		}

		public float Top
		{
			get { return _top; }

			set { _top = value; }
		}

		public float Angle
		{
			get { return _angle; }

			set { _angle = value; }
		}

		//-------------------------------------------------

		public float Width
		{
			get { return _width; }

			set {
				// Only negatives are rejected; a zero width makes both the measured and the drawn
				// size zero.
				if (value < 0.0f) {
					throw new ArgumentOutOfRangeException("value", "[0.0, ...]");
				}

				_width = value;
			}
		}

		//-------------------------------------------------

		public override Destination GetDestination()
		{
			// A link to this image points at its top edge, and the horizontal coordinate is always
			// 0.
			return new Destination(_page, 0.0f, _top);
		}

		//-------------------------------------------------

		public Obmevel.Graphics.Size Measure()
		{
			// A bitmap with no pixels in either direction would divide by zero below, so it
			// measures as empty.
			if (_value.Width <= 0 || _value.Height <= 0) {
				return new Obmevel.Graphics.Size(0.0f, 0.0f);
			}

			// Height keeps the aspect ratio: a 200x100 bitmap at width 300 gives 100 / 200 * 300 =
			// 150.
			float height = ((float) _value.Height) / ((float) _value.Width) * _width;

			return new Obmevel.Graphics.Size(_width, height);
		}

		//-------------------------------------------------

		public override void Draw(Obmevel.Graphics.IGraphics graphics)
		{
			if (_value.Width <= 0 || _value.Height <= 0) {
				return;
			}

			float height = ((float) _value.Height) / ((float) _value.Width) * _width;

			if (_angle == 0.0f) {
				graphics.DrawImage(_value, _left, _top, _width, height);
				return;
			}

			// Rotation is about the top-left corner; saving and restoring state keeps the rotation
			// from turning elements drawn later.
			graphics.SaveState();
			graphics.Rotate(_left, _top, _angle);

			graphics.DrawImage(_value, _left, _top, _width, height);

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
