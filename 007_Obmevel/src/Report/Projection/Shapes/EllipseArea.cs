/*
 * Fills and strokes an ellipse shape at its offset within the scene, using the shape's pen and
 * brush. When the shape has a non-zero angle, the ellipse is rotated about its center.
 */
using Obmevel.Graphics;
using Obmevel.Report.Shapes;
using Obmevel.Utils.Geometry;


namespace Obmevel.Report.Projection.Shapes
{
    class EllipseArea : Area
    {
        private Obmevel.Report.Shapes.Ellipse _ellipse;


        public EllipseArea(Obmevel.Report.Shapes.Ellipse ellipse)
        {
            _ellipse = ellipse;
        }


        public override void Draw(IGraphics graphics)
        {
            if (_width <= 0 || _height <= 0) return;

            float x = ClientToView(0, 0).X + _scene.Left;
            float y = ClientToView(0, 0).Y + _scene.Top;

            graphics.Pen = _ellipse.Pen;
            graphics.Brush = _ellipse.Brush;

            if (_ellipse.Angle == 0)
            {
                graphics.DrawEllipse(x + _ellipse.X, y + _ellipse.Y, _ellipse.Width, _ellipse.Height, PaintMode.FillStroke);
            }
            else
            {
                // The pivot is the shape's center moved by the scene offset. The rotation only
                // lasts until RestoreState, so sibling areas drawn later are not turned.
                Obmevel.Graphics.Point center = _ellipse.GetCenter();

                graphics.SaveState();
                graphics.Rotate(x + center.X, y + center.Y, _ellipse.Angle);
                graphics.DrawEllipse(x + _ellipse.X, y + _ellipse.Y, _ellipse.Width, _ellipse.Height, PaintMode.FillStroke);
                graphics.RestoreState();
            }
        }
    }
}
