/*
 * Reads a pen record from a metafile and turns it into a graphics pen scaled to the current
 * mapping state. A pen with the null style maps to no pen at all, and style codes that have no
 * case fall back to a solid line.
 */
using System;

namespace Obmevel.WMF
{
    internal class Pen : Object
    {
        #region Fields

        private Graphics.Color _color;
        private float _width;
        private short _style;

        #endregion

        #region Constructor

        public Pen()
        {
            _color = Graphics.Colors.Black;
            _style = 0;
        }

        #endregion

        #region Properties

        public override ObjectType Type
        {
            get { return ObjectType.Pen; }
        }

        public Graphics.Color Color
        {
            get { return _color; }
        }
        public float Width
        {
            get { return _width; }
        }
        public short Style
        {
            get { return _style; }
        }

        #endregion

        #region Read

        /// <summary>
        /// Reads the style, a 16-bit width, skips the next two bytes, then reads a color with its
        /// trailing reserved byte: ten bytes in all.
        /// </summary>
        public override void Load(Reader reader)
        {
            _style = reader.ReadShort();
            _width = reader.ReadShort();
            reader.Stream.Position += 2;
            _color = reader.ReadRGBColor();
        }

        #endregion

        #region Unique

        public Graphics.Pen GetPen(State state)
        {
            if (_style == 5) // NULL
            {
                return null;
            }

            // Width
            float width = Math.Abs(_width * state.ScaleX / state.ExtentX);
            if (width < 0.01F)
            {
                width = 0.01F;
            }

            // Style
            Graphics.DashStyle style = Graphics.DashStyle.Solid;
            switch (_style)
            {
                case 0: // PS_SOLID
                    style = Graphics.DashStyle.Solid;
                    break;
                case 2: // PS_DOT
                    style = Graphics.DashStyle.Dot;
                    break;
                case 1: // PS_DASH
                    style = Graphics.DashStyle.Dash;
                    break;
                case 3: // PS_DASHDOT
                    style = Graphics.DashStyle.DashDot;
                    break;
                case 4: // PS_DASHDOTDOT
                    style =Graphics.DashStyle.DashDotDot;
                    break;
            }

            // Cap, join and miter limit are fixed values, since the record read by Load carries
            // none of them.
            return new Graphics.Pen(_color, width, style,
                Graphics.LineCap.Flat, Graphics.LineJoin.Miter, 10);
        }

        #endregion
    }
}
