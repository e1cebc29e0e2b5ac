/*
 * Draws one index entry: the caption, a space, then every page where the entry occurs, each page
 * number wrapped in a hyperlink to its destination page and position. The font, brush and
 * character spacing come from the item's level style and are set once before any text is drawn.
 */
using System;
using Obmevel.Graphics;
using Obmevel.Report.Index;
using Obmevel.Report.Targets;
using Obmevel.Report.Text;
using Obmevel.Utils.Geometry;


namespace Obmevel.Report.Projection.Index
{
    class ItemArea : Area
    {
        private Item _item;


        public ItemArea(Item item)
        {
            _item = item;
        }


        public override void Draw(IGraphics graphics)
        {
            // A zero or negative size means the area got no room in the layout, so nothing is
            // drawn.
            if (_width <= 0 || _height <= 0) return;

            Style style = _item.Level.Style;
            graphics.Font = style.Font;
            graphics.Brush = style.Brush;
            graphics.CharSpacing = style.CharSpacing;

            float xs = ClientToView(0, 0).X + _scene.Left;
            float ys = ClientToView(0, 0).Y + _scene.Top;
            float xe = xs;

            graphics.DrawString(xe, ys, _item.Caption);
            graphics.DrawString(" ");

            // The separator is written after every target but the last. For example, three targets
            // start count at 2 and draw two ", " strings.
            int count = _item.Targets.Count - 1;

            foreach(Target target in _item.Targets)
            {
                Destination dest = target.Destination;

                graphics.StartHyperlink(dest.Page.AbsoluteIndex, dest.X, dest.Y);
                graphics.DrawString(dest.Page.FormattedNumber());
                graphics.EndHyperlink();

                if (count > 0)
                {
                    graphics.DrawString(", ");
                    count--;
                }
            }
        }
    }
}
