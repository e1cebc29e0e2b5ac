/*
 * Draws the single letter of an index alphabet marker in the alphabet's style, at the scene's left
 * edge or shifted by the alphabet's alignment.
 */
using System;
using Obmevel.Graphics;
using Obmevel.Report.Index;
using Obmevel.Report.Text;
using Obmevel.Utils.Geometry;


namespace Obmevel.Report.Projection.Index
{
    class MarkerArea : Area
    {
        private Marker _marker;


        public MarkerArea(Marker marker)
        {
            _marker = marker;
        }


        public override void Draw(IGraphics graphics)
        {
            if (_width <= 0 || _height <= 0) return;

            Style style = _marker.Index.Alphabet.Style;
            graphics.Font = style.Font;
            graphics.Brush = style.Brush;
            graphics.CharSpacing = style.CharSpacing;

            float x = ClientToView(0, 0).X + _scene.Left;
            float y = ClientToView(0, 0).Y + _scene.Top;

            // Center adds half of the width left over after the letter, and Right adds all of it.
            // Any other alignment keeps x at the scene's left. With scene width 20 and letter
            // width 8, Center shifts by 6 and Right by 12.
            switch (_marker.Index.Alphabet.Alignment)
            {
                case AlphabetAlignment.Center: x += (_scene.Width - graphics.CharWidth(_marker.Letter))/2; break;
                case AlphabetAlignment.Right: x += _scene.Width - graphics.CharWidth(_marker.Letter); break;
            }

            graphics.DrawString(x, y, _marker.Letter.ToString());
        }
    }
}
