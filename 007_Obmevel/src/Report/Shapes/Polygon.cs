/*
 * Describes a closed figure by a point collection, pen and brush. When measured, it adds one
 * Polygon projection covering the composition's scene to that composition's content.
 */
using System;
using Obmevel.Report.Projection;
using Obmevel.Graphics;
using Obmevel.Report.Projection.Shapes;

namespace Obmevel.Report.Shapes
{
	internal class Polygon : Element, IPolygon
	{
		private Pen _pen;
		private Brush _brush;
		/// <summary>
		/// Left unset by the constructor, so Points reads null until a valid collection is
		/// assigned.
		/// </summary>
		private PointCollection _points;

		public Polygon(Report report, IElement parent) : base(report, parent) { }

		#region Свойства класса

		public override ElementType Type { get { return ElementType.Polygon; } }

		public Pen Pen { get { return _pen; } set { _pen = value; } }
		public Brush Brush { get { return _brush; } set { _brush = value; } }

		/// <summary>
		/// The setter throws ArgumentNullException for null and ArgumentOutOfRangeException for
		/// fewer than three points: two points are rejected, three are accepted.
		/// </summary>
		public PointCollection Points
		{
			get { return _points; }
			set
			{
				if (value == null) throw new ArgumentNullException();
				if (value.Count < 3) throw new ArgumentOutOfRangeException(null, "[3, ...]");

				_points = value;
			}
		}

		#endregion

		#region Методы класса

		/// <summary>
		/// Scene bounds, not the points, size the projection. Graphics and breakApart are unused,
		/// and the result is always MeasureResult.All.
		/// </summary>
		public override MeasureResult Measure(Composition composition, IGraphics graphics, bool breakApart)
		{
			var area = new Projection.Shapes.Polygon(this);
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
		/// Process and Exit run back to back on the visitor.
		/// </summary>
		public override void Process(IVisitor visitor)
		{
			visitor.Process(this);
			visitor.Exit(this);
		}

		#endregion
	}
}
