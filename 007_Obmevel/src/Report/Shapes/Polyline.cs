/*
 * Describes an open chain of segments by a point collection and a pen. When measured, it appends
 * one Polyline projection spanning the composition's scene to that composition's content.
 */
using System;
using Obmevel.Report.Projection;
using Obmevel.Graphics;
using Obmevel.Report.Projection.Shapes;

namespace Obmevel.Report.Shapes
{
	internal class Polyline : Element, IPolyline
	{
		private Pen _pen;
		/// <summary>
		/// Null until assigned, because the constructor does not set it.
		/// </summary>
		private PointCollection _points;

		public Polyline(Report report, IElement parent) : base(report, parent) { }

		#region Свойства класса

		public override ElementType Type { get { return ElementType.Polyline; } }

		public Pen Pen { get { return _pen; } set { _pen = value; } }

		/// <summary>
		/// Null throws ArgumentNullException, and a collection with fewer than two points throws
		/// ArgumentOutOfRangeException: one point fails, two pass as a single segment.
		/// </summary>
		public PointCollection Points
		{
			get { return _points; }
			set
			{
				if (value == null) throw new ArgumentNullException();
				if (value.Count < 2) throw new ArgumentOutOfRangeException(null, "[2, ...]");

				_points = value;
			}
		}

		#endregion

		#region Методы класса

		/// <summary>
		/// The projection takes the composition's scene bounds; graphics and breakApart go unread,
		/// and MeasureResult.All is returned.
		/// </summary>
		public override MeasureResult Measure(Composition composition, IGraphics graphics, bool breakApart)
		{
			var area = new Projection.Shapes.Polyline(this);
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
		/// Calls Process then Exit on the visitor, with nothing visited between them.
		/// </summary>
		public override void Process(IVisitor visitor)
		{
			visitor.Process(this);
			visitor.Exit(this);
		}

		#endregion
	}
}
