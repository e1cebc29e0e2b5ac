/*
 * Replays a report path's MoveTo, LineTo, CurveTo and ClosePath commands as one filled and stroked
 * shape, shifting each point into view space.
 */
using System;
using Obmevel.Graphics;
using static Obmevel.Graphics.Path;
using R = Obmevel.Report.Shapes;

namespace Obmevel.Report.Projection.Shapes
{
	internal class Path : Area
	{
		private R.Path _path;

		public Path(R.Path path)
		{
			_path = path;
		}

		public override Obmevel.Graphics.Rectangle GetBounds(IGraphics graphics)
		{
			// Bounds come straight from the path data, in the path's own coordinates without the
			// view offset.
			return _path.Data.GetBounds();
		}

		public override void Draw(IGraphics graphics)
		{
			if (Width <= 0 || Height <= 0)
				return;

			Point point = ClientToView(0, 0);
			float X = point.X + _scene.Left;
			float Y = point.Y + _scene.Top;

			graphics.Pen = _path.Pen;
			graphics.Brush = _path.Brush;

			graphics.StartShape(PaintMode.FillStroke);
			// Every command falls between StartShape and EndShape. Command types other than these
			// four match no case and are skipped.
			foreach (ICommand command in _path.Data.Commands)
			{
				switch (command.Type)
				{
					case CommandType.MoveTo:
					{
						MoveToCommand cmd = (MoveToCommand)command;
						graphics.MoveTo(X + cmd.X, Y + cmd.Y);
						break;
					}
					case CommandType.LineTo:
					{
						LineToCommand cmd = (LineToCommand)command;
						graphics.LineTo(X + cmd.X, Y + cmd.Y);
						break;
					}
					case CommandType.CurveTo:
					{
						CurveToCommand cmd = (CurveToCommand)command;
						graphics.CurveTo(X + cmd.X1, Y + cmd.Y1, X + cmd.X2, Y + cmd.Y2, X + cmd.X3, Y + cmd.Y3);
						break;
					}
					case CommandType.ClosePath:
					{
						graphics.ClosePath();
						break;
					}
				}
			}
			graphics.EndShape();
		}
	}
}
