/*
 * A closed shape through a list of points, filled with its brush and stroked with its pen.
 */
using System;
using Obmevel.Graphics;

namespace Obmevel.Express
{
	internal class Polygon : Element, IPolygon
	{
		private Pen _pen;
		private Brush _brush;

		/// <summary>
		/// The constructor creates no collection, so this stays null until Points is assigned.
		/// </summary>
		private PointCollection _points;

		//-------------------------------------------------

		public Polygon(Page page) : base(page)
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

		//-------------------------------------------------

		public Obmevel.Graphics.PointCollection Points
		{
			get { return _points; }

			set {
				if (value == null) {
					throw new ArgumentNullException();
				}
				// Fewer than three points cannot enclose an area, so such lists are rejected along
				// with null.
				if (value.Count < 3) {
					throw new ArgumentOutOfRangeException(null, "[3, ...]");
				}

				_points = value;
			}
		}

		//-------------------------------------------------

		public override void Draw(Obmevel.Graphics.IGraphics graphics)
		{
			graphics.Pen = _pen;
			graphics.Brush = _brush;

			// Pen and brush are set on the shared graphics object just before this call, replacing
			// whatever earlier elements left there.
			graphics.DrawPolygon(_points, PaintMode.FillStroke);
		}

		//-------------------------------------------------

		public override void Process(Visitor visitor)
		{
			visitor.Process(this);
			visitor.Exit(this);
		}

	}
}
