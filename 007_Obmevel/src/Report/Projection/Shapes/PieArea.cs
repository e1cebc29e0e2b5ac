/*
 * Fills and strokes a pie slice at its offset within the scene, from StartAngle to EndAngle, using
 * the shape's pen and brush. When the shape has a non-zero angle, the slice is rotated about its
 * center.
 */
using Obmevel.Graphics;
using Obmevel.Report.Shapes;
using Obmevel.Utils.Geometry;


namespace Obmevel.Report.Projection.Shapes
{
    class PieArea : Area
    {
        private Obmevel.Report.Shapes.Pie _pie;


        public PieArea(Obmevel.Report.Shapes.Pie pie)
        {
            _pie = pie;
        }


        public override void Draw(IGraphics graphics)
        {
            if (_width <= 0 || _height <= 0) return;

            float x = ClientToView(0, 0).X + _scene.Left;
            float y = ClientToView(0, 0).Y + _scene.Top;

            graphics.Pen = _pie.Pen;
            graphics.Brush = _pie.Brush;

            if (_pie.Angle == 0)
            {
                graphics.DrawPie(x + _pie.X, y + _pie.Y, _pie.Width, _pie.Height, _pie.StartAngle, _pie.EndAngle, PaintMode.FillStroke);
            }
            else
            {
                // The pivot is the shape's center plus the scene offset. The state is saved first
                // and restored after drawing so the rotation applies only to this slice.
                Obmevel.Graphics.Point center = _pie.GetCenter();

                graphics.SaveState();
                graphics.Rotate(x + center.X, y + center.Y, _pie.Angle);
                graphics.DrawPie(x + _pie.X, y + _pie.Y, _pie.Width, _pie.Height, _pie.StartAngle, _pie.EndAngle, PaintMode.FillStroke);
                graphics.RestoreState();
            }
        }
    }
}
