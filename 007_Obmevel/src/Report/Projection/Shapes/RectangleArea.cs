/*
 * Fills and strokes a rectangle at its offset within the scene, with rounded corners when the
 * shape has a radius. When the angle is non-zero, the rectangle is rotated about its center.
 */
using Obmevel.Graphics;
using Obmevel.Report.Shapes;
using Obmevel.Utils.Geometry;


namespace Obmevel.Report.Projection.Shapes
{
    class RectangleArea : Area
    {
        private Obmevel.Report.Shapes.Rectangle _rectangle;


        public RectangleArea(Obmevel.Report.Shapes.Rectangle rectangle)
        {
            _rectangle = rectangle;
        }


        public override void Draw(IGraphics graphics)
        {
            if (_width <= 0 || _height <= 0) return;

            float x = ClientToView(0, 0).X + _scene.Left;
            float y = ClientToView(0, 0).Y + _scene.Top;

            graphics.Pen = _rectangle.Pen;
            graphics.Brush = _rectangle.Brush;

            if (_rectangle.Angle == 0)
            {
                // Both corner values passed to DrawRoundRect are twice the radius, so radius 5
                // passes 10 and 10. A radius of 0 gives rx 0 and selects a plain rectangle.
                float rx = _rectangle.Radius * 2;
                if (rx == 0)
                    graphics.DrawRectangle(x + _rectangle.X, y + _rectangle.Y, _rectangle.Width, _rectangle.Height, PaintMode.FillStroke);
                else
                    graphics.DrawRoundRect(x + _rectangle.X, y + _rectangle.Y, _rectangle.Width, _rectangle.Height, rx, rx, PaintMode.FillStroke);
            }
            else
            {
                // This branch repeats the plain-or-rounded choice inside a saved state, rotated
                // about the shape's center plus the scene offset. A change to one branch has to be
                // made in the other as well.
                Obmevel.Graphics.Point center = _rectangle.GetCenter();

                graphics.SaveState();
                graphics.Rotate(x + center.X, y + center.Y, _rectangle.Angle);
                float rx = _rectangle.Radius * 2;
                if (rx == 0)
                    graphics.DrawRectangle(x + _rectangle.X, y + _rectangle.Y, _rectangle.Width, _rectangle.Height, PaintMode.FillStroke);
                else
                    graphics.DrawRoundRect(x + _rectangle.X, y + _rectangle.Y, _rectangle.Width, _rectangle.Height, rx, rx, PaintMode.FillStroke);
                graphics.RestoreState();
            }
        }
    }
}
