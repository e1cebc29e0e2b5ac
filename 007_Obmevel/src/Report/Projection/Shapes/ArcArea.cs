/*
 * Strokes an arc shape at its offset within the scene. When the shape has a non-zero angle, the
 * drawing is rotated about the shape's center.
 */
using Obmevel.Graphics;
using Obmevel.Report.Shapes;
using Obmevel.Utils.Geometry;


namespace Obmevel.Report.Projection.Shapes
{
    class ArcArea : Area
    {
        private Obmevel.Report.Shapes.Arc _arc;


        public ArcArea(Obmevel.Report.Shapes.Arc arc)
        {
            _arc = arc;
        }


        public override void Draw(IGraphics graphics)
        {
            if (_width <= 0 || _height <= 0) return;

            float x = ClientToView(0, 0).X + _scene.Left;
            float y = ClientToView(0, 0).Y + _scene.Top;

            graphics.Pen = _arc.Pen;

            if (_arc.Angle == 0)
            {
                graphics.DrawArc(x + _arc.X, y + _arc.Y, _arc.Width, _arc.Height, _arc.StartAngle, _arc.EndAngle, PaintMode.Stroke);
            }
            else
            {
                // The center is relative to the scene, so it gets the same x and y offset as the
                // arc. The saved state is restored so the rotation does not apply to later
                // drawing. An angle of exactly 0 skips the save and rotate steps.
                Obmevel.Graphics.Point center = _arc.GetCenter();

                graphics.SaveState();
                graphics.Rotate(x + center.X, y + center.Y, _arc.Angle);
                graphics.DrawArc(x + _arc.X, y + _arc.Y, _arc.Width, _arc.Height, _arc.StartAngle, _arc.EndAngle, PaintMode.Stroke);
                graphics.RestoreState();
            }
        }
    }
}
