/*
 * Describes a text label by anchor point, font, brush, text and rotation. When measured, it adds
 * one Label projection covering the composition's full scene to that composition's content.
 */
using Obmevel.Report.Projection;
using Obmevel.Graphics;
using Obmevel.Report.Projection.Shapes;

namespace Obmevel.Report.Shapes
{
	internal class Label : Element, ILabel
	{
		public Label(Report report, IElement parent) : base(report, parent) { }

		#region Свойства класса

		public override ElementType Type { get { return ElementType.Label; } }

		/// <summary>
		/// Auto-properties with no checks: Text, Font and Brush may stay null, and any float is
		/// accepted.
		/// </summary>
		public Font Font { get; set; }
		public Brush Brush { get; set; }
		public float X { get; set; }
		public float Y { get; set; }
		public string Text { get; set; }
		public float Angle { get; set; }

		#endregion

		#region Методы класса

		/// <summary>
		/// The label stores no width or height, so the projection is given the composition's scene
		/// bounds. The result is MeasureResult.All in every case.
		/// </summary>
		public override MeasureResult Measure(Composition composition, IGraphics graphics, bool breakApart)
		{
			var area = new Projection.Shapes.Label(this);
			area.Parent = composition;
			area.Left = composition.Scene.Left;
			area.Top = composition.Scene.Top;
			area.Width = composition.Scene.Width;
			area.Height = composition.Scene.Height;
			area.ResetScene();
			composition.Content.Add(area);

			return MeasureResult.All;
		}

		public override void Process(IVisitor visitor)
		{
			visitor.Process(this);
			visitor.Exit(this);
		}

		#endregion
	}
}
