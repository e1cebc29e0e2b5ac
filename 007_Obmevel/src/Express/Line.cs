/*
 * A straight segment between two points, stroked with its own pen; it takes part in page drawing
 * and visitor traversal like the other elements.
 */
using Obmevel.Graphics;

namespace Obmevel.Express
{
	internal class Line : Element, ILine
	{
		private Pen _pen;

		private float _x1;
		private float _y1;
		private float _x2;
		private float _y2;

		//-------------------------------------------------

		public Line(Page page) : base(page)
		{
		}

		//-------------------------------------------------

		public Obmevel.Graphics.Pen Pen
		{
			get { return _pen; }

			set { _pen = value; }
		}

		// Line interface.

		public float X1
		{
			get { return _x1; }

			set { _x1 = value; }
		}

		public float Y1
		{
			get { return _y1; }

			set { _y1 = value; }
		}

		public float X2
		{
			get { return _x2; }

			set { _x2 = value; }
		}

		public float Y2
		{
			get { return _y2; }

			set { _y2 = value; }
		}

		//-------------------------------------------------

		public override void Draw(Obmevel.Graphics.IGraphics graphics)
		{
			// The pen is assigned to the shared graphics object on every draw, since earlier
			// elements may have left a different pen there.
			graphics.Pen = _pen;

			graphics.DrawLine(_x1, _y1, _x2, _y2);
		}

		//-------------------------------------------------

		public override void Process(Visitor visitor)
		{
			// The visitor sees the element and then its exit, with nothing between, since a line
			// has no children.
			visitor.Process(this);
			visitor.Exit(this);
		}

	}
}
