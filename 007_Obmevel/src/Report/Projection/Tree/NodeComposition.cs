/*
 * Draws one tree node's content and the connector lines that join it to its child nodes. PointA is
 * where this node's vertical line starts, and a child's PointB is where the horizontal branch to
 * that child ends. The three flags are set from outside and decide which lines are drawn. Children
 * are drawn first, each followed by its branch, and the vertical line comes last.
 */
using Obmevel.Graphics;
using Obmevel.Report.Tree;


namespace Obmevel.Report.Projection.Tree
{
    class NodeComposition : Composition
    {
        private Obmevel.Report.Tree.Node _node;
        private Point _pointA;
        private Point _pointB;
        private bool _drawLineA;
        private bool _drawLineB;
        private bool _drawLineC;


        public NodeComposition(Obmevel.Report.Tree.Node node)
        {
            _node = node;
            _pointA = new Point();
            _pointB = new Point();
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
            if (_width <= 0 || _height <= 0) return;

            // Points A and B are relative to their composition's top-left. A child's PointB is
            // converted through the child's Left and Top, which are offsets within this
            // composition.
            float xa = ClientToView(0, 0).X;
            float ya = ClientToView(0, 0).Y;
            float xb = xa + PointA.X;
            float yb = ya + PointA.Y;
            float xc = xb;
            float yc = yb;
            float ly = yb;

            foreach(Area nd in _content)
            {
                nd.Draw(graphics);

                if (nd is NodeComposition)
                {
                    NodeComposition comp = (NodeComposition)nd;
                    xc = xa + comp.Left + comp.PointB.X;
                    yc = ya + comp.Top + comp.PointB.Y;
                    if (comp.DrawLineB)
                    {
                        if (_node.GetTree().GetLines().Pen != null)
                        {
                            graphics.Pen = _node.GetTree().GetLines().Pen;
                            // The branch starts half a pen width left of the vertical line so the
                            // two strokes overlap at the corner.
                            graphics.DrawLine(xb - _node.GetTree().GetLines().Pen.Width/2, yc, xc, yc);
                        }
                        // ly follows the last child whose branch is enabled, even when the tree
                        // has no pen, so the vertical line ends at that branch.
                        ly = yc;
                    }
                }
            }

            if (_drawLineC)
            {
                // With DrawLineC set, the vertical line runs to the node's bottom, minus the
                // bottom padding when paddings exist, instead of stopping at the last branch.
                ly = ya + _height;
                if (_paddings != null) ly -= _paddings.Bottom;
            }

            if (_drawLineA)
            {
                if (_node.GetTree().GetLines().Pen != null)
                {
                    graphics.Pen = _node.GetTree().GetLines().Pen;
                    // With no enabled child branch and DrawLineC off, ly still equals yb and the
                    // line has zero length.
                    graphics.DrawLine(xb, yb, xb, ly);
                }
            }
        }
    }
}
