/*
 * Draws a straight line with the shape's pen between its two end points, both relative to the
 * scene's top-left. With the scene at view (10,20) and end points (0,0)-(30,0), the line runs from
 * (10,20) to (40,20).
 */
using Obmevel.Graphics;
using Obmevel.Report.Shapes;
using Obmevel.Utils.Geometry;


namespace Obmevel.Report.Projection.Shapes
{
    class LineArea : Area
    {
        private Obmevel.Report.Shapes.Line _line;


        public LineArea(Obmevel.Report.Shapes.Line line)
        {
            _line = line;
        }


        public override void Draw(IGraphics graphics)
        {
            if (_width <= 0 || _height <= 0) return;

            float x = ClientToView(0, 0).X + _scene.Left;
            float y = ClientToView(0, 0).Y + _scene.Top;

            graphics.Pen = _line.Pen;
            graphics.DrawLine(x + _line.X1, y + _line.Y1, x + _line.X2, y + _line.Y2);
        }
    }
}
