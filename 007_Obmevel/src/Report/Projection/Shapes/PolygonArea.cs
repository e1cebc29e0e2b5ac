/*
 * Fills and strokes a polygon whose points are given relative to the scene's top-left, using the
 * shape's pen and brush.
 */
using Obmevel.Graphics;
using Obmevel.Report.Shapes;
using Obmevel.Utils.Geometry;


namespace Obmevel.Report.Projection.Shapes
{
    class PolygonArea : Area
    {
        private Obmevel.Report.Shapes.Polygon _polygon;


        public PolygonArea(Obmevel.Report.Shapes.Polygon polygon)
        {
            _polygon = polygon;
        }


        public override void Draw(IGraphics graphics)
        {
            if (_width <= 0 || _height <= 0) return;

            float x = ClientToView(0, 0).X + _scene.Left;
            float y = ClientToView(0, 0).Y + _scene.Top;

            // Points are copied into a new array shifted by the scene origin, so the shape's own
            // point array is left unchanged. An empty point array still reaches DrawPolygon as an
            // empty array.
            int n = _polygon.Points.Length;
            Obmevel.Graphics.Point[] points = new Obmevel.Graphics.Point[n];
            for(int i = 0; i < n; i++)
            {
                Obmevel.Graphics.Point point = _polygon.Points[i];
                points[i] = new Obmevel.Graphics.Point(x + point.X, y + point.Y);
            }

            graphics.Pen = _polygon.Pen;
            graphics.Brush = _polygon.Brush;
            graphics.DrawPolygon(points, PaintMode.FillStroke);
        }
    }
}
