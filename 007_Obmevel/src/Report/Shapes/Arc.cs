/*
 * Holds an arc's bounding box, start and end angles and rotation. When measured, it adds one
 * projection that wraps this element to the composition's content, and that projection is sized to
 * the composition's whole scene.
 */
using Obmevel.Report.Projection;
using Obmevel.Graphics;
using Obmevel.Report.Projection.Shapes;

namespace Obmevel.Report.Shapes
{
	internal class Arc : Element, IArc
	{
		private Pen _pen;
		private float _x, _y, _width, _height;
		private float _startAngle, _endAngle;
		private float _angle;

		public Arc(Report report, IElement parent) : base(report, parent) { }

		#region Свойства класса

		public override ElementType Type { get { return ElementType.Arc; } }

		public Pen Pen { get { return _pen; } set { _pen = value; } }

		public float X { get { return _x; } set { _x = value; } }

		public float Y { get { return _y; } set { _y = value; } }

		/// <summary>
		/// Width and Height reject negative values with ArgumentOutOfRangeException but allow zero;
		/// X, Y and the three angles are stored without any check.
		/// </summary>
		public float Width
		{
			get { return _width; }
			set
			{
				if (value < 0) throw new System.ArgumentOutOfRangeException(null, "[0.0, ...]");

				_width = value;
			}
		}

		public float Height
		{
			get { return _height; }
			set
			{
				if (value < 0) throw new System.ArgumentOutOfRangeException(null, "[0.0, ...]");

				_height = value;
			}
		}

		public float StartAngle { get { return _startAngle; } set { _startAngle = value; } }
		public float EndAngle { get { return _endAngle; } set { _endAngle = value; } }
		public float Angle { get { return _angle; } set { _angle = value; } }

		#endregion

		#region Методы класса

		/// <summary>
		/// Midpoint of the bounding box: X=10, Y=20, Width=40, Height=30 gives (10+20, 20+15) =
		/// (30, 35).
		/// </summary>
		public Point GetCenter()
		{
			float x = _x + _width / 2;
			float y = _y + _height / 2;
			return new Point(x, y);
		}

		/// <summary>
		/// The projection takes the composition's scene bounds, not the arc's own box, which stays
		/// reachable through the element passed to it. Graphics and breakApart are not read, and
		/// the result is MeasureResult.All in every case.
		/// </summary>
		public override MeasureResult Measure(Composition composition, IGraphics graphics, bool breakApart)
		{
			var area = new Projection.Shapes.Arc(this);
			area.Parent = composition;
			area.Left = composition.Scene.Left;
			area.Top = composition.Scene.Top;
			area.Width = composition.Scene.Width;
			area.Height = composition.Scene.Height;
			// Called only after all four bounds have been copied from the scene.
			area.ResetScene();
			composition.Content.Add(area);

			return MeasureResult.All;
		}

		/// <summary>
		/// Process and Exit are called back to back, with no child elements visited between them.
		/// </summary>
		public override void Process(IVisitor visitor)
		{
			visitor.Process(this);
			visitor.Exit(this);
		}

		#endregion
	}
}
