/*
 * Holds the position, size, corner radius, rotation angle, pen and brush of one rectangle on a
 * page, and draws it onto a graphics target. Draw first hands the pen and brush to the graphics
 * object, then draws a plain or rounded rectangle. For a non-zero angle it saves the graphics
 * state, rotates about the rectangle's center, draws, and restores. Process gives a visitor one
 * Process call and then one Exit call, with no child elements in between.
 */
using System;
using System.Diagnostics;
using Graphics = Obmevel.Graphics;
using Utils = Obmevel.Utils;
using TTF = Obmevel.TTF;

namespace Obmevel.Express
{
    /// <summary>
    /// Represents the rectangle element of a page.
    /// </summary>

    internal class Rectangle : Element, IRectangle
    {
        /// <summary>
        /// Draw passes the pen and brush to the graphics object exactly as stored; no null check is
        /// made here.
        /// </summary>
        private Graphics.Pen _pen;
        private Graphics.Brush _brush;

        private float _x;
        private float _y;
        private float _width;
        private float _height;
        private float _radius;
        private float _angle;

        public Rectangle (Page page)
            :
            base (page)
        {
        }

        public Graphics.Pen Pen { get { return _pen; } set { _pen = value; } }

        public Graphics.Brush Brush { get { return _brush; } set { _brush = value; } }

        public float X { get { return _x; } set { _x = value; } }

        public float Y { get { return _y; } set { _y = value; } }

        public float Width
        {
            get { return _width; }
            set
            {
                // Only negative widths are rejected, so a width of zero is accepted.
                if (value < 0.0f)
                {
                    throw new ArgumentOutOfRangeException (null, "[0.0, ...]");
                }
                _width = value;
            }
        }

        public float Height
        {
            get { return _height; }
            set
            {
                if (value < 0.0f)
                {
                    throw new ArgumentOutOfRangeException (null, "[0.0, ...]");
                }
                _height = value;
            }
        }

        /// <summary>
        /// Draw doubles this value and passes it as both rounding arguments. For example, Radius 5
        /// gives 10 and 10, and Radius 0 selects a plain rectangle instead.
        /// </summary>
        public float Radius
        {
            get { return _radius; }
            set
            {
                if (value < 0.0f)
                {
                    throw new ArgumentOutOfRangeException (null, "[0.0, ...]");
                }
                _radius = value;
            }
        }

        public float Angle { get { return _angle; } set { _angle = value; } }

        public Graphics.Point GetCenter ()
        {
            // The center is the origin plus half the size. For example, X 10 and Width 40 give a
            // center x of 30.
            float x = _x + _width / 2;
            float y = _y + _height / 2;
            return new Graphics.Point (x, y);
        }

        public override void Draw (Graphics.IGraphics graphics)
        {
            //Set pen & brush
            graphics.Pen = _pen;
            // These are set before either branch so that the plain, rounded and rotated drawings
            // all use the same pen and brush.
            graphics.Brush = _brush;

            // Draw shape
            if (_angle == 0.0f) // no rotation
            {
                float radii = _radius * 2;
                if (radii == 0.0f)
                {
                    graphics.DrawRectangle (_x, _y, _width, _height, Graphics.PaintMode.FillStroke);
                }
                else
                {
                    graphics.DrawRoundRect (_x, _y, _width, _height, radii, radii, Graphics.PaintMode.FillStroke);
                }
            }
            else // rotated
            {
                // Rotating about the center turns the rectangle in place, so the draw calls below
                // still use the unrotated X, Y, Width and Height.
                Graphics.Point center = GetCenter ();
                graphics.SaveState ();
                graphics.Rotate (center.X, center.Y, _angle);
                float radii = _radius * 2;
                if (radii == 0.0f)
                {
                    graphics.DrawRectangle (_x, _y, _width, _height, Graphics.PaintMode.FillStroke);
                }
                else
                {
                    graphics.DrawRoundRect (_x, _y, _width, _height, radii, radii, Graphics.PaintMode.FillStroke);
                }
                // Restoring the state undoes the rotation, so elements drawn afterwards on the
                // same graphics object are not rotated.
                graphics.RestoreState ();
            }
        }

        public override void Process (Visitor visitor)
        {
            visitor.Process (this);
            visitor.Exit (this);
        }
    }
}
