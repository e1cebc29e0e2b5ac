/*
 * Draws a tree's top-level contents and the connector lines that join them, the same way tree
 * nodes draw theirs. Children are drawn first. Each child Node gets a horizontal branch to its
 * PointB, and a vertical line runs down from PointA.
 */
using Obmevel.Graphics;
using R = Obmevel.Report.Tree;

namespace Obmevel.Report.Projection.Tree
{
	internal class Tree : Composition
	{
		private R.Tree _tree;

		private Point _pointA;
		private Point _pointB;
		private bool _drawLineA;
		private bool _drawLineB;
		private bool _drawLineC;

		public Tree(R.Tree tree)
		{
			_tree = tree;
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

			// Positions use ClientToView only, with no scene offset added.
			Point cp = ClientToView(0, 0);
			float X = cp.X;
			float Y = cp.Y;

			float x = X + PointA.X;
			float y = Y + PointA.Y;

			float x2 = x;
			float y2 = y;
			float y3 = y;

			// The line style comes directly from the report tree rather than through a node.
			R.Lines lines = _tree.GetLines();
			foreach (Area node in Content)
			{
				node.Draw(graphics);

				// Only Node children get branches; other areas in Content are drawn but not
				// connected.
				if (node is Node)
				{
					Node n = (Node)node;
					x2 = X + n.Left + n.PointB.X;
					y2 = Y + n.Top + n.PointB.Y;

					if (n.DrawLineB)
					{
						float offset = lines.Pen.Width/2;
						graphics.Pen = lines.Pen;
						// The branch starts at the vertical line's x and is raised by half the pen
						// width, so their edges meet.
						graphics.DrawLine(x+offset, y2-offset, x2, y2-offset);
						y3 = y2;
					}
				}
			}
			// y3 is the last branch's y unless DrawLineC carries the line to the bottom edge, Y +
			// Height. If neither applies, y3 still equals y and the vertical line has zero length.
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
