/*
 * Describes a straight segment by its two endpoints and a pen. When measured, it adds one Line
 * projection sized to the composition's scene to that composition's content.
 */
using Obmevel.Report.Projection;
using Obmevel.Graphics;
using Obmevel.Report.Projection.Shapes;

namespace Obmevel.Report.Shapes
{
	internal class Line : Element, ILine
	{
		private Pen _pen;
		/// <summary>
		/// Start point (_x1, _y1) and end point (_x2, _y2); any values are accepted, including
		/// equal points.
		/// </summary>
		private float _x1, _y1, _x2, _y2;

		public Line(Report report, IElement parent) : base(report, parent) { }

		#region Свойства класса

		public override ElementType Type { get { return ElementType.Line; } }

		public Pen Pen { get { return _pen; } set { _pen = value; } }
		public float X1 { get { return _x1; } set { _x1 = value; } }
		public float Y1 { get { return _y1; } set { _y1 = value; } }
		public float X2 { get { return _x2; } set { _x2 = value; } }
		public float Y2 { get { return _y2; } set { _y2 = value; } }

		#endregion

		#region Методы класса

		/// <summary>
		/// The segment's coordinates are not used for sizing; the projection takes the whole scene
		/// of the composition. Graphics and breakApart are not read, and MeasureResult.All is
		/// always returned.
		/// </summary>
		public override MeasureResult Measure(Composition composition, IGraphics graphics, bool breakApart)
		{
			var area = new Projection.Shapes.Line(this);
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
		/// Calls Process then Exit on the visitor with nothing visited between them.
		/// </summary>
		public override void Process(IVisitor visitor)
		{
			visitor.Process(this);
			visitor.Exit(this);
		}

		#endregion
	}
}
