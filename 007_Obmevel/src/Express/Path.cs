/*
 * A free-form shape that records move, line, curve and close commands into an owned graphics path
 * and replays them onto the graphics object when drawn. The shape is both filled with its brush
 * and stroked with its pen.
 */
using Obmevel.Graphics;

namespace Obmevel.Express
{
	internal class Path : Element, IPath
	{
		private Pen _pen;
		private Brush _brush;
		private Obmevel.Graphics.Path _data;

		//-------------------------------------------------

		public Path(Page page) : base(page)
		{
			// The command list starts empty and is owned by this element; Data returns the path
			// itself, so commands added through it are drawn too.
			_data = new Obmevel.Graphics.Path();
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

		public Obmevel.Graphics.Path Data
		{
			get { return _data; }
		}

		//-------------------------------------------------

		public void MoveTo(float x, float y)
		{
			_data.MoveTo(x, y);
		}

		//-------------------------------------------------

		public void LineTo(float x, float y)
		{
			_data.LineTo(x, y);
		}

		//-------------------------------------------------

		public void CurveTo(float x1, float y1, float x2, float y2, float x3, float y3)
		{
			_data.CurveTo(x1, y1, x2, y2, x3, y3);
		}

		//-------------------------------------------------

		public void ClosePath()
		{
			_data.ClosePath();
		}

		//-------------------------------------------------

		public override void Draw(Obmevel.Graphics.IGraphics graphics)
		{
			graphics.Pen = _pen;
			graphics.Brush = _brush;

			// StartShape and EndShape bracket the replayed commands into one figure painted in
			// FillStroke mode.
			graphics.StartShape(PaintMode.FillStroke);

			foreach (Obmevel.Graphics.Path.ICommand command in _data.Commands) {
				// Each command is cast to the class matching its Type; a type not listed here is
				// skipped.
				switch (command.Type) {
					case Obmevel.Graphics.Path.CommandType.MoveTo: {
						Obmevel.Graphics.Path.MoveToCommand cmd = (Obmevel.Graphics.Path.MoveToCommand) command;
						graphics.MoveTo(cmd.X, cmd.Y);
						break;
					}
					case Obmevel.Graphics.Path.CommandType.LineTo: {
						Obmevel.Graphics.Path.LineToCommand cmd = (Obmevel.Graphics.Path.LineToCommand) command;
						graphics.LineTo(cmd.X, cmd.Y);
						break;
					}
					case Obmevel.Graphics.Path.CommandType.CurveTo: {
						Obmevel.Graphics.Path.CurveToCommand cmd = (Obmevel.Graphics.Path.CurveToCommand) command;
						graphics.CurveTo(cmd.X1, cmd.Y1, cmd.X2, cmd.Y2, cmd.X3, cmd.Y3);
						break;
					}
					case Obmevel.Graphics.Path.CommandType.ClosePath: {
						graphics.ClosePath();
						break;
					}
				}
			}

			graphics.EndShape();
		}

		//-------------------------------------------------

		public override void Process(Visitor visitor)
		{
			visitor.Process(this);
			visitor.Exit(this);
		}

	}
}
