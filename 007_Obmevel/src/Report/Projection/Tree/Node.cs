/*
 * Draws a tree node's children, then its connector lines: a horizontal branch to each child node's
 * PointB and a vertical line down from PointA. The DrawLine flags are set from outside, default to
 * on, and switch each line on or off.
 */
using Obmevel.Graphics;
using R = Obmevel.Report.Tree;

namespace Obmevel.Report.Projection.Tree
{
	internal class Node : Composition
	{
		private Obmevel.Report.Tree.Node _node;

		/// <summary>
		/// PointA is where this node's vertical line starts. PointB is where its parent's branch
		/// ends, measured from this node's Left and Top.
		/// </summary>
		private Point _pointA;
		private Point _pointB;
		private bool _drawLineA;
		private bool _drawLineB;
		private bool _drawLineC;

		public Node(Obmevel.Report.Tree.Node node)
		{
			_node = node;
			_pointA = new Point(0, 0);
			_pointB = new Point(0, 0);
			_drawLineA = true;
			_drawLineB = true;
			_drawLineC = true;
		}

		public Point PointA
		{
			get { return _pointA; }
			set { _pointA = value; }
		}

		public Point PointB
		{
			get { return _pointB; }
			set { _pointB = value; }
		}

		public bool DrawLineA
		{
			get { return _drawLineA; }
			set { _drawLineA = value; }
		}

		public bool DrawLineB
		{
			get { return _drawLineB; }
			set { _drawLineB = value; }
		}

		public bool DrawLineC
		{
			get { return _drawLineC; }
			set { _drawLineC = value; }
		}

		public override void Draw(IGraphics graphics)
		{
			if (Width <= 0 || Height <= 0)
				return;

			Point cp = ClientToView(0, 0);
			float X = cp.X;
			float Y = cp.Y;

			float x = X + PointA.X;
			float y = Y + PointA.Y;

			float x2 = x;
			float y2 = y;
			float y3 = y;

			// Pen settings come from the owning tree's line style, so every node in one tree uses
			// the same pen.
			R.Lines lines = _node.GetTree().GetLines();
			foreach (Area node in Content)
			{
				node.Draw(graphics);

				if (node is Node)
				{
					Node n = (Node)node;
					x2 = X + n.Left + n.PointB.X;
					y2 = Y + n.Top + n.PointB.Y;

					if (n.DrawLineB)
					{
						// The branch is raised by half the pen width; a pen width of 2 shifts it
						// by 1. y3 keeps the y of the last branch drawn, so the vertical line can
						// stop there.
						float offset = lines.Pen.Width/2;
						graphics.Pen = lines.Pen;
						graphics.DrawLine(x+offset, y2-offset, x2, y2-offset);
						y3 = y2;
					}
				}
			}
			// With DrawLineC set, the vertical line runs to the bottom of this node instead of
			// stopping at the last branch.
			if (_drawLineC)
				y3 = Y + Height;
			if (_drawLineA)
			{
				graphics.Pen = lines.Pen;
				graphics.DrawLine(x, y, x, y3);
			}
		}
	}
}
