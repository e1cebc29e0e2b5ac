/*
 * Draws a shape label's text in its font and brush at the label's offset within the scene. When an
 * angle is set, the text is rotated about its anchor point.
 */
using System;
using Obmevel.Graphics;
using Obmevel.Report.Shapes;
using Obmevel.Utils.Geometry;


namespace Obmevel.Report.Projection.Shapes
{
    class LabelArea : Area
    {
        private global::Obmevel.Report.Shapes.Label _label;


        public LabelArea(global::Obmevel.Report.Shapes.Label label)
        {
            _label = label;
        }


        public override void Draw(IGraphics graphics)
        {
            // Null or empty text draws nothing and leaves the font and brush unchanged.
            if (_width <= 0 || _height <= 0 || _label.Text == null || _label.Text.Equals("")) return;

            float x = ClientToView(0, 0).X + _scene.Left;
            float y = ClientToView(0, 0).Y + _scene.Top;

            graphics.Font = _label.Font;
            graphics.Brush = _label.Brush;

            if (_label.Angle == 0)
            {
                graphics.DrawString(x + _label.X, y + _label.Y, _label.Text);
            }
            else
            {
                graphics.SaveState();
                // Unlike the other shapes, the pivot is the label's own X/Y drawing position
                // rather than a center, so the text turns about its starting point.
                graphics.Rotate(x + _label.X, y + _label.Y, _label.Angle);
                graphics.DrawString(x + _label.X, y + _label.Y, _label.Text);
                graphics.RestoreState();
            }
        }
    }
}
