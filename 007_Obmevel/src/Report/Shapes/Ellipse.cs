/*
 * Holds an ellipse's bounding box, pen, brush and rotation. When measured, it adds a single
 * Ellipse projection to the composition's content, and that projection spans the composition's
 * whole scene.
 */
using Obmevel.Report.Projection;
using Obmevel.Graphics;
using Obmevel.Report.Projection.Shapes;

namespace Obmevel.Report.Shapes
{
	internal class Ellipse : Element, IEllipse
	{
		private Pen _pen;
		private Brush _brush;
		private float _x, _y, _width, _height;
		private float _angle;

		public Ellipse(Report report, IElement parent) : base(report, parent) { }

		#region Свойства класса

		public override ElementType Type { get { return ElementType.Ellipse; } }

		public Pen Pen { get { return _pen; } set { _pen = value; } }
		public Brush Brush { get { return _brush; } set { _brush = value; } }
		public float X { get { return _x; } set { _x = value; } }
		public float Y { get { return _y; } set { _y = value; } }

		/// <summary>
		/// Negative widths and heights throw ArgumentOutOfRangeException; zero passes, and X, Y and
		/// Angle accept any value.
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

		public float Angle { get { return _angle; } set { _angle = value; } }

		#endregion

		#region Методы класса

		/// <summary>
		/// Center of the bounding box, found by adding half of each size to the corner: X=0, Y=0,
		/// Width=100, Height=50 gives (50, 25).
		/// </summary>
		public Point GetCenter()
		{
			float x = _x + _width / 2;
			float y = _y + _height / 2;
			return new Point(x, y);
		}

		/// <summary>
		/// Scene bounds are copied onto the projection before ResetScene, and the projection is
		/// then appended to Content. Graphics and breakApart go unused, and MeasureResult.All is
		/// returned every time.
		/// </summary>
		public override MeasureResult Measure(Composition composition, IGraphics graphics, bool breakApart)
		{
			var area = new Projection.Shapes.Ellipse(this);
			area.Parent = composition;
			area.Left = composition.Scene.Left;
			area.Top = composition.Scene.Top;
			area.Width = composition.Scene.Width;
			area.Height = composition.Scene.Height;
			area.ResetScene();
			composition.Content.Add(area);

			return MeasureResult.All;
		}

		/// <summary>
		/// Calls Process then Exit on the visitor, with no children visited in between.
		/// </summary>
		public override void Process(IVisitor visitor)
		{
			visitor.Process(this);
			visitor.Exit(this);
		}

		#endregion
	}
}
