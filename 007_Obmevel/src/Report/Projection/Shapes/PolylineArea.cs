/*
 * Strokes an open chain of line segments through the shape's points, shifted to the scene's
 * top-left.
 */
using Obmevel.Graphics;
using Obmevel.Report.Shapes;
using Obmevel.Utils.Geometry;


namespace Obmevel.Report.Projection.Shapes
{
    class PolylineArea : Area
    {
        private Obmevel.Report.Shapes.Polyline _polyline;


        public PolylineArea(Obmevel.Report.Shapes.Polyline polyline)
        {
            _polyline = polyline;
        }


        public override void Draw(IGraphics graphics)
        {
            if (_width <= 0 || _height <= 0) return;

            float x = ClientToView(0, 0).X + _scene.Left;
            float y = ClientToView(0, 0).Y + _scene.Top;

            // Only the pen is set because DrawLines takes no paint mode. The shifted copy leaves
            // the shape's own points unchanged; point (5,5) in a scene at (100,50) becomes
            // (105,55).
            int n = _polyline.Points.Length;
            Obmevel.Graphics.Point[] points = new Obmevel.Graphics.Point[n];
            for (int i = 0; i < n; i++)
            {
                Obmevel.Graphics.Point point = _polyline.Points[i];
                points[i] = new Obmevel.Graphics.Point(x + point.X, y + point.Y);
            }

            graphics.Pen = _polyline.Pen;
            graphics.DrawLines(points);
        }
    }
}
