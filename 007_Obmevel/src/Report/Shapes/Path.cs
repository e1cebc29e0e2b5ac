/*
 * Builds a free-form figure by forwarding move, line, curve and close commands to a Graphics.Path
 * it owns, with a pen and brush for drawing. When measured, it adds one Path projection spanning
 * the composition's scene to that composition's content.
 */
using System;
using Obmevel.Report.Projection;
using Obmevel.Graphics;
using Obmevel.Report.Projection.Shapes;

namespace Obmevel.Report.Shapes
{
	internal class Path : Element, IPath
	{
		private Pen _pen;
		private Brush _brush;
		/// <summary>
		/// Created in the constructor and exposed only through a getter, so Data is never null and
		/// cannot be replaced.
		/// </summary>
		private Graphics.Path _data;

		public Path(Report report, IElement parent) : base(report, parent)
		{
			_data = new Graphics.Path();
		}

		#region Свойства класса

		public override ElementType Type { get { return ElementType.Path; } }

		public Pen Pen { get { return _pen; } set { _pen = value; } }
		public Brush Brush { get { return _brush; } set { _brush = value; } }
		public Graphics.Path Data { get { return _data; } }

		#endregion

		#region Методы класса

		/// <summary>
		/// MoveTo, LineTo, CurveTo and ClosePath each pass their arguments unchanged to the method
		/// of the same name on Data, in the order the caller makes the calls.
		/// </summary>
		public void MoveTo(float x, float y)
		{
			_data.MoveTo(x, y);
		}

		public void LineTo(float x, float y)
		{
			_data.LineTo(x, y);
		}

		public void CurveTo(float x1, float y1, float x2, float y2, float x3, float y3)
		{
			_data.CurveTo(x1, y1, x2, y2, x3, y3);
		}

		public void ClosePath()
		{
			_data.ClosePath();
		}

		/// <summary>
		/// Scene bounds rather than path extents size the projection. Graphics and breakApart are
		/// ignored, and the result is MeasureResult.All.
		/// </summary>
		public override MeasureResult Measure(Composition composition, IGraphics graphics, bool breakApart)
		{
			var area = new Projection.Shapes.Path(this);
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
