using System;
using Obmevel.Sparkle.Utils;

namespace Obmevel.Sparkle.Graphics
{
    /// <summary>
    /// Defines a construct that draws lines, curves and shape outlines.
    /// </summary>
    public class Pen
    {
        private Color _color;
        private float _width;
        private DashStyle _style;
        private float[] _pattern;
        private LineCap _cap;
        private LineJoin _join;
        private float _miterLimit;

        /// <summary>
        /// Initialize a new instance from <see cref="Pen"/> and specifies the <see cref="Color"/>.
        /// </summary>
        /// <param name="color"></param>
        public Pen(Color color) : this(color, 1.0F, DashStyle.Solid, LineCap.Flat, LineJoin.Miter, 10.0F)
        {
        }

        /// <summary>
        /// Initialize a new instance from <see cref="Pen"/> and specifies the <see cref="Color"/> and <see cref="Width"/>.
        /// </summary>
        /// <param name="color"></param>
        /// <param name="width"></param>
        public Pen(Color color, float width) : this(color, width, DashStyle.Solid, LineCap.Flat, LineJoin.Miter, 10.0F)
        {
        }

        /// <summary>
        /// Initialize a new instance from <see cref="Pen"/> and specifies the <see cref="Color"/> and <see cref="DashStyle"/>.
        /// </summary>
        /// <param name="color"></param>
        /// <param name="style"></param>
        public Pen(Color color, DashStyle style) : this(color, 1.0F, style, LineCap.Flat, LineJoin.Miter, 10.0F)
        {
        }

        /// <summary>
        /// Initialize a new instance from <see cref="Pen"/> and specifies the <see cref="Color"/>, <see cref="Width"/> and <see cref="DashStyle"/>.
        /// </summary>
        /// <param name="color"></param>
        /// <param name="width"></param>
        /// <param name="style"></param>
        public Pen(Color color, float width, DashStyle style) : this(color, width, style, LineCap.Flat, LineJoin.Miter, 10.0F)
        {
        }

        /// <summary>
        /// Initialize a new instance from <see cref="Pen"/> and specifies the <see cref="Color"/>, <see cref="Width"/>, <see cref="DashStyle"/>, <see cref="LineCap"/>, <see cref="LineJoin"/> and <see cref="MiterLimit"/>.
        /// </summary>
        /// <param name="color"></param>
        /// <param name="width"></param>
        /// <param name="style"></param>
        /// <param name="cap"></param>
        /// <param name="join"></param>
        /// <param name="miterLimit"></param>
        public Pen(Color color, float width, DashStyle style, LineCap cap, LineJoin join, float miterLimit)
        {
            // Width must be positive and the miter limit at least 1; violations throw at
            // construction.
            if (color == null)
            {
                throw new ArgumentNullException("color");
            }

            if (width <= 0.0F)
            {
                throw new ArgumentOutOfRangeException("width", "(0.0, ...]");
            }

            if (miterLimit < 1.0F)
            {
                throw new ArgumentOutOfRangeException("miterLimit", "[1.0, ...]");
            }

            _color = color;
            _width = width;
            _style = style;
            _cap = cap;
            _join = join;
            _miterLimit = miterLimit;
        }

        /// <summary>
        /// Initialize a new instance from <see cref="Pen"/> and specifies the <see cref="Color"/>, <see cref="Width"/>, <see cref="DashStyle"/>, the custom pattern <see cref="Pattern"/>, <see cref="LineCap"/>, <see cref="LineJoin"/> and <see cref="MiterLimit"/>.
        /// </summary>
        /// <param name="color"></param>
        /// <param name="width"></param>
        /// <param name="style"></param>
        /// <param name="pattern"></param>
        /// <param name="cap"></param>
        /// <param name="join"></param>
        /// <param name="miterLimit"></param>
        public Pen(Color color, float width, DashStyle style, float[] pattern, LineCap cap, LineJoin join, float miterLimit) : this(color, width, style, cap, join, miterLimit)
        {
            // The array is stored as given, not copied, so later changes to it alter this pen's
            // hash and equality.
            _pattern = pattern;
        }

        /// <summary>
        /// Gets <see cref="Color"/> of <see cref="Pen"/>.
        /// </summary>
        public Color Color
        {
            get { return _color; }
        }

        /// <summary>
        /// Gets <see cref="Width"/> of <see cref="Pen"/>.
        /// </summary>
        public float Width
        {
            get { return _width; }
        }

        /// <summary>
        /// Gets <see cref="DashStyle"/> of <see cref="Pen"/>.
        /// </summary>
        public DashStyle Style
        {
            get { return _style; }
        }

        /// <summary>
        /// Gets the custom pattern of <see cref="Pen"/>.
        /// </summary>
        public float[] Pattern
        {
            get { return _pattern; }
        }

        /// <summary>
        /// Gets <see cref="LineCap"/> of <see cref="Pen"/>.
        /// </summary>
        public LineCap Cap
        {
            get { return _cap; }
        }

        /// <summary>
        /// Gets <see cref="LineJoin"/> of <see cref="Pen"/>.
        /// </summary>
        public LineJoin Join
        {
            get { return _join; }
        }

        /// <summary>
        /// Gets <see cref="MiterLimit"/> of <see cref="Pen"/>.
        /// </summary>
        public float MiterLimit
        {
            get { return _miterLimit; }
        }

        /// <summary>
        /// Combines all settings; each custom pattern value is folded in with a factor of 31 so
        /// element order affects the hash.
        /// </summary>
        public override int GetHashCode()
        {
            int hashcode = _color.GetHashCode() ^ _width.GetHashCode() ^ _style.GetHashCode() ^ _cap.GetHashCode() ^ _join.GetHashCode() ^ _miterLimit.GetHashCode();

            if (!_pattern.IsNullOrEmpty())
            {
                foreach (float value in _pattern)
                {
                    hashcode = (hashcode * 31) ^ value.GetHashCode();
                }
            }

            return hashcode;
        }

        public override bool Equals(object obj)
        {
            if (obj == null)
            {
                return false;
            }

            if (obj == (object)this)
            {
                return true;
            }

            if (obj is Pen)
            {
                Pen other = (Pen)obj;

                if (_color.Equals(other.Color) && _width == other.Width && _style == other.Style && _cap == other.Cap && _join == other.Join && _miterLimit == other.MiterLimit)
                {
                    float[] otherPattern = other.Pattern;
                    // Same array instance, or both null, counts as equal.
                    if (_pattern == otherPattern)
                    {
                        return true;
                    }

                    // When this pen's pattern is null or empty but the other's is not, this falls
                    // through and returns false.
                    if (!_pattern.IsNullOrEmpty())
                    {
                        if (otherPattern.IsNullOrEmpty())
                        {
                            return false;
                        }
                        else
                        {
                            if (_pattern.Length != otherPattern.Length)
                            {
                                return false;
                            }

                            int count = _pattern.Length;

                            for (int index = 0; index < count; index++)
                            {
                                if (_pattern[index] != otherPattern[index])
                                {
                                    return false;
                                }
                            }

                            return true;
                        }
                    }
                }
            }

            return false;
        }
    }

    /// <summary>
    /// Dash lengths in units of the line width; PathOperator.SetLinePattern multiplies them by the
    /// pen width.
    /// </summary>
    internal static class DashStylePattern
    {
        public static float[] Solid = new float[0];
        public static float[] Dash = new float[] { 7.0F, 4.0F };
        public static float[] DashDot = new float[] { 7.0F, 4.0F, 1.0F, 4.0F };
        public static float[] DashDotDot = new float[] { 7.0F, 4.0F, 1.0F, 2.0F, 1.0F, 4.0F };
        public static float[] Dot = new float[] { 1.0F, 2.0F };

        public static float[] GetPattern(Pen pen)
        {
            switch (pen.Style)
            {
                case DashStyle.Solid: return Solid;
                case DashStyle.Dash: return Dash;
                case DashStyle.DashDot: return DashDot;
                case DashStyle.DashDotDot: return DashDotDot;
                case DashStyle.Dot: return Dot;
                // A Custom style with no pattern falls back to a solid line.
                case DashStyle.Custom: return pen.Pattern.IsNullOrEmpty() ? Solid : pen.Pattern;
                default: return Solid;
            }
        }
    }
}
