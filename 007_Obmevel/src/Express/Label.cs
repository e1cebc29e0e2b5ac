/*
 * A text element drawn at a point with its own font and brush, optionally rotated about that
 * point. Draw pushes the font and brush into the shared graphics object before painting, so each
 * label sets them afresh.
 */
using System;
using Obmevel.Graphics;

namespace Obmevel.Express
{
	internal class Label : Element, ILabel
	{
		private Font _font;
		private Brush _brush;

		private float _x;
		private float _y;
		private string _text;

		private float _angle;

		//-------------------------------------------------

		public Label(Page page) : base(page)
		{
		}

		//-------------------------------------------------

		public Obmevel.Graphics.Font Font
		{
			get { return _font; }

			set { _font = value; }
		}

		public Obmevel.Graphics.Brush Brush
		{
			get { return _brush; }

			set { _brush = value; }
		}

		// Label interface.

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

		public string Text
		{
			get { return _text; }

			set { _text = value; }
		}

		public float Angle
		{
			get { return _angle; }

			set { _angle = value; }
		}

		//-------------------------------------------------

		public override void Draw(Obmevel.Graphics.IGraphics graphics)
		{
			// Null or empty text draws nothing and leaves the graphics font and brush unchanged.
			if (String.IsNullOrEmpty(_text)) {
				return;
			}

			graphics.Font  = _font;
			graphics.Brush = _brush;

			if (_angle == 0.0f) {
				graphics.DrawString(_x, _y, _text);
				return;
			}

			// State is saved before rotating and restored after, so the rotation does not carry
			// into later elements.
			graphics.SaveState();
			graphics.Rotate(_x, _y, _angle);

			graphics.DrawString(_x, _y, _text);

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
