/*
 * An open chain of connected segments through a list of points, stroked with its pen and never
 * filled.
 */
using System;
using Obmevel.Graphics;

namespace Obmevel.Express
{
	internal class Polyline : Element, IPolyline
	{
		private Pen _pen;
		/// <summary>
		/// The constructor leaves this null until Points is assigned.
		/// </summary>
		private PointCollection _points;

		//-------------------------------------------------

		public Polyline(Page page) : base(page)
		{
		}

		//-------------------------------------------------

		public Obmevel.Graphics.Pen Pen
		{
			get { return _pen; }

			set { _pen = value; }
		}

		//-------------------------------------------------

		public Obmevel.Graphics.PointCollection Points
		{
			get { return _points; }

			set {
				if (value == null) {
					throw new ArgumentNullException();
				}
				// A chain needs at least two points to form one segment, so null and shorter lists
				// are rejected.
				if (value.Count < 2) {
					throw new ArgumentOutOfRangeException(null, "[2, ...]");
				}

				_points = value;
			}
		}

		//-------------------------------------------------

		public override void Draw(Obmevel.Graphics.IGraphics graphics)
		{
			graphics.Pen = _pen;

			graphics.DrawLines(_points);
		}

		//-------------------------------------------------

		public override void Process(Visitor visitor)
		{
			visitor.Process(this);
			visitor.Exit(this);
		}

	}
}
