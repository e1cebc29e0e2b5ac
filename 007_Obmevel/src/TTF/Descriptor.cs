/*
 * Holds the metrics and attributes of a TrueType font descriptor as plain get/set properties, with
 * no checking of the values set. Each property reads and writes one backing field, so callers can
 * replace any default after construction.
 */
using System;

using Obmevel.Graphics;

namespace Obmevel.TTF
{
    internal class Descriptor
    {
        private String _fontFamily;
        private String _fontName;
        private int _fontAscent;
        private int _fontDescent;
        private int _fontCapHeight;
        private ulong _fontFlags;
        private Rectangle _fontBBox;
        private float _fontItalicAngle;
        private int _fontStemVertical;
        private int _fontStemHorizontal;

        /// <summary>
        /// Defaults apply until a caller overwrites them: ascent 800, descent -200 (negative
        /// because it lies below the baseline), cap height 700, flags 0x28 and a fixed bounding
        /// box. Family and name start as null, and the italic angle and both stem widths start at
        /// 0.
        /// </summary>
        public Descriptor()
        {
            _fontAscent = 800;
            _fontDescent = -200;
            _fontCapHeight = 700;
            _fontFlags = 0x28UL;
            _fontBBox = new Rectangle(-50, -200, 1050, 1200);
        }

        public String FontFamily
        {
            get { return _fontFamily; }
            set { _fontFamily = value; }
        }

        public String FontName
        {
            get { return _fontName; }
            set { _fontName = value; }
        }

        public int FontAscent
        {
            get { return _fontAscent; }
            set { _fontAscent = value; }
        }

        public int FontDescent
        {
            get { return _fontDescent; }
            set { _fontDescent = value; }
        }

        public int FontCapHeight
        {
            get { return _fontCapHeight; }
            set { _fontCapHeight = value; }
        }

        public ulong FontFlags
        {
            get { return _fontFlags; }
            set { _fontFlags = value; }
        }

        public Rectangle FontBBox
        {
            get { return _fontBBox; }
            set { _fontBBox = value; }
        }

        public float FontItalicAngle
        {
            get { return _fontItalicAngle; }
            set { _fontItalicAngle = value; }
        }

        public int FontStemVertical
        {
            get { return _fontStemVertical; }
            set { _fontStemVertical = value; }
        }

        public int FontStemHorizontal
        {
            get { return _fontStemHorizontal; }
            set { _fontStemHorizontal = value; }
        }
    }
}
